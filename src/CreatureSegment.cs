using Microsoft.Xna.Framework;

namespace Fish
{
    class CreatureSegment
    {
        public Vector2 position;
        public float lengthToNext;
        public float radius;

        public static float defaultRadius = 25f;
        public static float defaultLength = 60f;

        // The minimum angle two creature segments will that that
        // will look the best in-game based on current spline and spine shape
        public static float minAngle = MathHelper.ToRadians(35f);

        public CreatureSegment(Vector2 pos)
        {
            position = pos;

            lengthToNext = defaultLength;
            radius = defaultRadius;
        }

        public CreatureSegment(Vector2 pos, float l, float r)
        {
            position = pos;
            lengthToNext = l;
            radius = r;
        }

        public CreatureSegment(CreatureSegment cs)
        {
            position = cs.position;
            lengthToNext = cs.lengthToNext;
            radius = cs.radius;
        }
    }
}
