/*
 * Static helpers shared by the game: angle, distance and rotation math on Vector2, random numbers,
 * points and colours from one Random, and edge-detected mouse and keyboard input. Input queries
 * compare a current snapshot with the previous one, so UpdateMouseState and UpdateKeyboardState
 * must run once per frame, before that frame's press, hold or release checks. ConstrainAngle
 * combines the signed-angle and winding tests to move a point whose bend falls below a limit.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Fish
{
    internal class MyFuncs
    {
        /// <summary>
        /// A single generator backs every random helper below, so all draws come from one sequence.
        /// </summary>
        public static readonly Random rng = new Random();
        static MouseState ms;
        static MouseState preMS;
        static KeyboardState ks;
        static KeyboardState preKS;
        /// <summary>
        /// Moves the current snapshot into the previous one before reading the mouse. Calling this
        /// twice in one frame leaves both snapshots almost equal, and a new press would then go
        /// unnoticed.
        /// </summary>
        public static void UpdateMouseState()
        {
            preMS = ms;
            ms = Mouse.GetState();
        }
        public static void UpdateKeyboardState()
        {
            preKS = ks;
            ks = Keyboard.GetState();
        }
        public static float AngleBetweenVectors(Vector2 a, Vector2 b, Vector2 c)
        {
            Vector2 u = a - b;
            Vector2 v = c - b;
            return AngleBetweenVectors(u, v);
        }
        /// <summary>
        /// This is the same angle at b, made negative when signed is true and the cross product of
        /// b→a and b→c is negative. Example: a=(1,0), b=(0,0), c=(0,1) gives cross 1, so the result
        /// is +π/2.
        /// </summary>
        public static float AngleBetweenVectors(Vector2 a, Vector2 b, Vector2 c, bool signed)
        {
            Vector2 u = a - b;
            Vector2 v = c - b;
            return AngleBetweenVectors(u, v) * (signed == true && u.X*v.Y-u.Y*v.X<0 ? -1 : 1);
        }
        /// <summary>
        /// Calculates the angle in radians between two vectors. Result is always positive.
        /// </summary>
        public static float AngleBetweenVectors(Vector2 a, Vector2 b)
        {
            // Clamping stops rounding from pushing the cosine past ±1, where Acos returns NaN. A
            // zero-length vector still gives NaN through 0/0.
            return MathF.Acos(Math.Clamp(Vector2.Dot(a, b) / (a.Length() * b.Length()), -1, 1));
        }
        /// <summary>
        /// The sign rule here is the reverse of the three-point overload. With signed true, the
        /// result is positive when a.X*b.Y - a.Y*b.X is negative and negative otherwise. Example:
        /// a=(1,0), b=(0,1) gives cross 1, so the result is -π/2.
        /// </summary>
        public static float AngleBetweenVectors(Vector2 a, Vector2 b, bool signed)
        {
            return MathF.Acos(Math.Clamp(Vector2.Dot(a, b) / (a.Length() * b.Length()), -1, 1)) * (signed == false || a.X * b.Y - a.Y * b.X < 0 ? 1 : -1);
        }
        /// <summary>
        /// Returns the point exactly distance away from b, in the direction of a. Example:
        /// a=(10,0), b=(0,0), distance 4 gives (4,0). If a equals b, Normalize divides by zero and
        /// the result is NaN.
        /// </summary>
        public static Vector2 ConstrainDistance(Vector2 a, Vector2 b, float distance)
        {
            return b + Vector2.Normalize(a - b) * distance;
        }
        /// <summary>
        /// The signed angle at v2 between v1 and v3 picks the case. If the angle is at or above
        /// angleConstraint, or is NaN from coincident points, v1 comes back unchanged. Otherwise a
        /// vector of the given length is built from CreatureSegment.minAngle and the signed
        /// direction of v2 - v3 against the x axis. It is mirrored according to the winding of the
        /// three points and added to v2. angleConstraint is used only in the threshold test.
        /// </summary>
        public static Vector2 ConstrainAngle(Vector2 v1, Vector2 v2, Vector2 v3, float angleConstraint, float length)
        {
            float signedAngle = AngleBetweenVectors(v1, v2, v3, true);
            if (MathF.Abs(signedAngle) >= angleConstraint || float.IsNaN(signedAngle))
            {
                return v1;
            }
            Vector2 vec;
            if(Clockwise(v1, v2, v3))
            { 
                vec = AngleToVector(CreatureSegment.minAngle + AngleBetweenVectors(Vector2.UnitX, v2 - v3, true)) * length;
                vec.X = -vec.X;
            }
            else
            {
                vec = AngleToVector(CreatureSegment.minAngle - AngleBetweenVectors(Vector2.UnitX, v2 - v3, true)) * length;
                vec = -vec;
            }
            return v2 + vec;
        }
        public static Vector2 AngleToVector(float angle)
        {
            return new Vector2(MathF.Cos(angle), MathF.Sin(angle));
        }
        public static float VectorToAngle(Vector2 vector)
        {
            return AngleBetweenVectors(vector, Vector2.UnitX);
        }
        public static float VectorToAngle(Vector2 vector, bool signed)
        {
            return AngleBetweenVectors(vector, Vector2.UnitX, signed);
        }
        /// <summary>
        /// Returns true when the cross product of b - a and c - a is zero or negative, so collinear
        /// points count as clockwise.
        /// </summary>
        public static bool Clockwise(Vector2 a, Vector2 b, Vector2 c)
        {
            //https://stackoverflow.com/questions/1165647/how-to-determine-if-a-list-of-polygon-points-are-in-clockwise-order
            return (b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y) <= 0;
        }
        public static Vector2 RotateVector(Vector2 v, float radians)
        {
            return new Vector2(v.X * MathF.Cos(radians) - v.Y * MathF.Sin(radians), v.X * MathF.Sin(radians) + v.Y * MathF.Cos(radians));
        }
        public static float RandomFloat()
        {
            return rng.NextSingle();
        }
        public static float RandomFloat(float max)
        {
            return rng.NextSingle() * max;
        }
        public static float RandomFloat(float min, float max)
        {
            return rng.NextSingle() * (max-min) + min;
        }
        public static Vector2 RandomPoint()
        {
            return new Vector2(RandomFloat(), RandomFloat());
        }
        public static Vector2 RandomPoint(float maxX, float maxY)
        {
            return new Vector2(RandomFloat(maxX), RandomFloat(maxY));
        }
        public static Vector2 RandomPoint(float minX, float maxX, float minY, float maxY)
        {
            return new Vector2(RandomFloat(minX, maxX), RandomFloat(minY, maxY));
        }
        public static Color RandomColor()
        {
            return new Color(rng.Next(256), rng.Next(256), rng.Next(256));
        }
        public static Color RandomColor(int min, int max)
        {
            return new Color(rng.Next(min, max), rng.Next(min, max), rng.Next(min, max));
        }
        /// <summary>
        /// Gives a fixed colour for an integer: the hash is shifted by 0, 1 and 2 bits and each
        /// result is taken modulo 256. Example: hash 300 gives (44, 150, 75). A negative hash gives
        /// negative remainders.
        /// </summary>
        public static Color RandomColor(int hash)
        {
            int r = hash % 256;
            int g = (hash >> 1) % 256;
            int b = (hash >> 2) % 256;
            return new Color(r, g, b);
        }
        public static Vector2 MousePosition()
        {
            return ms.Position.ToVector2();
        }
        public static Vector2 LastMousePosition()
        {
            return preMS.Position.ToVector2();
        }
        /// <summary>
        /// Button 1 is left, 2 is right and 3 is middle; any other number returns false. Returns
        /// true only on the frame the button changes from released to pressed.
        /// </summary>
        public static bool MousePress(int mouseButton)
        {
            if (mouseButton == 1)
                return preMS.LeftButton == ButtonState.Released && ms.LeftButton == ButtonState.Pressed;
            else if (mouseButton == 2)
                return preMS.RightButton == ButtonState.Released && ms.RightButton == ButtonState.Pressed;
            else if (mouseButton == 3)
                return preMS.MiddleButton == ButtonState.Released && ms.MiddleButton == ButtonState.Pressed;
            else
                return false;
        }
        /// <summary>
        /// True only when the button was down in both snapshots, so it is false on the first frame
        /// of a press.
        /// </summary>
        public static bool MouseHold(int mouseButton)
        {
            if (mouseButton == 1)
                return preMS.LeftButton == ButtonState.Pressed && ms.LeftButton == ButtonState.Pressed;
            else if (mouseButton == 2)
                return preMS.RightButton == ButtonState.Pressed && ms.RightButton == ButtonState.Pressed;
            else if (mouseButton == 3)
                return preMS.MiddleButton == ButtonState.Pressed && ms.MiddleButton == ButtonState.Pressed;
            else
                return false;
        }
        public static bool MouseRelease(int mouseButton)
        {
            if (mouseButton == 1)
                return preMS.LeftButton == ButtonState.Pressed && ms.LeftButton == ButtonState.Released;
            else if (mouseButton == 2)
                return preMS.RightButton == ButtonState.Pressed && ms.RightButton == ButtonState.Released;
            else if (mouseButton == 3)
                return preMS.MiddleButton == ButtonState.Pressed && ms.MiddleButton == ButtonState.Released;
            else
                return false;
        }

        static bool KeyPress(Keys key)
        {
            return preKS.IsKeyUp(key) && ks.IsKeyDown(key);
        }
        /// <summary>
        /// Drops the digits after decimalPlaces by casting the scaled value to int, which rounds
        /// toward zero. Example: 3.14159 with 2 places becomes 314.159, then 314, then 3.14. -2.567
        /// with 1 place gives -2.5.
        /// </summary>
        public static float Truncate(float value, int decimalPlaces)
        {
            return ((int)(value * MathF.Pow(10, decimalPlaces))) / MathF.Pow(10, decimalPlaces);
        }
    }
}
