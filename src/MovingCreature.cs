/*
 * Each Update moves segment 0 through MoveCreature to a point speed units from its current
 * position toward target, then runs the base Creature update.
 */
using Microsoft.Xna.Framework;
using System;

namespace Fish
{
    internal class MovingCreature : Creature
    {
        public Vector2 direction;
        public Vector2 target;
        private float speed;
        public float Speed { get => speed; set { speed = value;
            } }


        public bool useTarget = true;

        public MovingCreature() : base() { }

        public MovingCreature(Vector2[] _segments) : base(_segments)
        {
            direction = Vector2.One;
            // Speed is distance per Update; the parameterless constructor leaves it at 0.
            speed = 6;
        }

        public override void Update()
        {
            MoveCreature(SegmentPosition(0) + Vector2.Normalize(target - SegmentPosition(0)) * speed, 0);
            base.Update();
        }
    }
}
