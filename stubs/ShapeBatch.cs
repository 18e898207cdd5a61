// Stand-in for ShapeBatch of the ShapeUtils library, which no package registry serves.
// Written from this project's calls alone: it collects vertex-coloured triangles in call order
// and draws them with MonoGame's BasicEffect, in pixel coordinates, at End(). With antialiasing on,
// they are drawn into a multisampled layer that is then laid over the screen (a multisampled back
// buffer can't be had under Xvfb).
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace ShapeUtils
{
    public static class ShapeBatch
    {
        private const int CircleSides = 48;

        private static GraphicsDevice device;
        private static BasicEffect effect;
        private static bool antialiasing;
        private static RenderTarget2D layer;
        private static SpriteBatch layerBatch;
        private static readonly List<VertexPositionColor> vertices = new List<VertexPositionColor>();

        public static void EnableAntialiasing(GraphicsDeviceManager graphics)
        {
            antialiasing = true;
            // Switching to the layer and back must keep what was drawn on the screen before.
            graphics.PreparingDeviceSettings += (sender, e) => e.GraphicsDeviceInformation.PresentationParameters.RenderTargetUsage = RenderTargetUsage.PreserveContents;
        }

        public static void Begin(GraphicsDevice graphicsDevice)
        {
            if (effect == null || device != graphicsDevice)
            {
                device = graphicsDevice;
                effect = new BasicEffect(device) { VertexColorEnabled = true };
                layerBatch = new SpriteBatch(device);
                layer = null;
            }
            Viewport viewport = device.Viewport;
            if (antialiasing && (layer == null || layer.Width != viewport.Width || layer.Height != viewport.Height))
            {
                layer?.Dispose();
                layer = new RenderTarget2D(device, viewport.Width, viewport.Height, false, SurfaceFormat.Color, DepthFormat.None, 4, RenderTargetUsage.DiscardContents);
            }
            effect.Projection = Matrix.CreateOrthographicOffCenter(0, viewport.Width, viewport.Height, 0, 0, 1);
            vertices.Clear();
        }

        public static void End()
        {
            if (vertices.Count > 0)
            {
                if (antialiasing)
                {
                    device.SetRenderTarget(layer);
                    device.Clear(Color.Transparent);
                }
                device.BlendState = BlendState.AlphaBlend;
                device.DepthStencilState = DepthStencilState.None;
                device.RasterizerState = RasterizerState.CullNone;
                foreach (EffectPass pass in effect.CurrentTechnique.Passes)
                {
                    pass.Apply();
                    device.DrawUserPrimitives(PrimitiveType.TriangleList, vertices.ToArray(), 0, vertices.Count / 3);
                }
                if (antialiasing)
                {
                    device.SetRenderTarget(null);
                    layerBatch.Begin();
                    layerBatch.Draw(layer, Vector2.Zero, Color.White);
                    layerBatch.End();
                }
            }
            vertices.Clear();
        }

        public static void Triangle(Vector2 a, Vector2 b, Vector2 c, Color color)
        {
            vertices.Add(new VertexPositionColor(new Vector3(a, 0), color));
            vertices.Add(new VertexPositionColor(new Vector3(b, 0), color));
            vertices.Add(new VertexPositionColor(new Vector3(c, 0), color));
        }

        public static void TriangleOutline(Vector2 a, Vector2 b, Vector2 c, Color color)
        {
            Line(a, b, 1f, color);
            Line(b, c, 1f, color);
            Line(c, a, 1f, color);
        }

        // x and y are the top-left corner.
        public static void Box(float x, float y, float width, float height, Color color)
        {
            Quad(new Vector2(x, y), new Vector2(x + width, y), new Vector2(x + width, y + height), new Vector2(x, y + height), color);
        }

        // The border lies inside the box.
        public static void BoxOutline(float x, float y, float width, float height, float thickness, Color color)
        {
            Box(x, y, width, thickness, color);
            Box(x, y + height - thickness, width, thickness, color);
            Box(x, y + thickness, thickness, height - 2 * thickness, color);
            Box(x + width - thickness, y + thickness, thickness, height - 2 * thickness, color);
        }

        public static void Line(Vector2 start, Vector2 end, float thickness, Color color)
        {
            Vector2 along = end - start;
            if (along == Vector2.Zero)
                return;
            Vector2 side = Vector2.Normalize(new Vector2(-along.Y, along.X)) * thickness / 2f;
            Quad(start + side, end + side, end - side, start - side, color);
        }

        public static void Circle(Vector2 center, float radius, Color color)
        {
            Fan(center, radius, 0, MathHelper.TwoPi, CircleSides, color);
        }

        // The outline is centred on the circle's edge.
        public static void CircleOutline(Vector2 center, float radius, float thickness, Color color)
        {
            Arc(center, radius, thickness, 0, MathHelper.TwoPi, CircleSides, color);
        }

        // angle points from the centre into the body, so the half disc lies on the other side.
        public static void SemiCircle(Vector2 center, float radius, float angle, Color color)
        {
            Fan(center, radius, angle + MathHelper.PiOver2, MathHelper.Pi, CircleSides / 2, color);
        }

        public static void SemiCircleOutline(Vector2 center, float radius, float angle, float thickness, Color color)
        {
            Arc(center, radius, thickness, angle + MathHelper.PiOver2, MathHelper.Pi, CircleSides / 2, color);
        }

        private static void Quad(Vector2 a, Vector2 b, Vector2 c, Vector2 d, Color color)
        {
            Triangle(a, b, c, color);
            Triangle(a, c, d, color);
        }

        private static Vector2 OnCircle(Vector2 center, float radius, float angle)
        {
            return center + new Vector2(MathF.Cos(angle), MathF.Sin(angle)) * radius;
        }

        private static void Fan(Vector2 center, float radius, float start, float sweep, int sides, Color color)
        {
            for (int i = 0; i < sides; i++)
            {
                Triangle(center, OnCircle(center, radius, start + sweep * i / sides), OnCircle(center, radius, start + sweep * (i + 1) / sides), color);
            }
        }

        private static void Arc(Vector2 center, float radius, float thickness, float start, float sweep, int sides, Color color)
        {
            float inner = radius - thickness / 2f, outer = radius + thickness / 2f;
            for (int i = 0; i < sides; i++)
            {
                float a = start + sweep * i / sides, b = start + sweep * (i + 1) / sides;
                Quad(OnCircle(center, inner, a), OnCircle(center, outer, a), OnCircle(center, outer, b), OnCircle(center, inner, b), color);
            }
        }
    }
}
