// Stand-in for the XNA Framework 3.1 graphics types: only the members the project calls. No renderer
// can be had here, so CommitChanges and Draw draw nothing; an Effect takes its code as effect source
// text and declares the parameters that the source declares at its top level.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using System.Text.RegularExpressions;

namespace Microsoft.Xna.Framework.Graphics
{
    public struct Color
    {
        public byte R, G, B, A;

        public Color(byte r, byte g, byte b, byte a) { R = r; G = g; B = b; A = a; }

        public Color(Vector4 vector)
        {
            R = ToByte(vector.X); G = ToByte(vector.Y); B = ToByte(vector.Z); A = ToByte(vector.W);
        }

        public static Color Black { get { return new Color(0, 0, 0, 255); } }
        public static Color White { get { return new Color(255, 255, 255, 255); } }

        public Vector4 ToVector4() { return new Vector4(R / 255f, G / 255f, B / 255f, A / 255f); }

        private static byte ToByte(float value)
        {
            return (byte)Math.Round(Math.Max(0f, Math.Min(1f, value)) * 255f);
        }
    }

    public class GraphicsDevice { }

    public class Texture2D { }

    public class EffectPool { }

    public enum CompilerOptions { None }

    public class Effect
    {
        private static readonly Regex Declaration = new Regex(@"^\s*(?:\w+\s+)*\w+\s+(\w+)\s*[;:=]", RegexOptions.Singleline);
        private static readonly Regex Comment = new Regex(@"//[^\n]*|/\*.*?\*/", RegexOptions.Singleline);
        private readonly EffectParameterCollection _parameters = new EffectParameterCollection();

        /// <summary>
        /// Unlike XNA, nothing is compiled. Comments are blanked and text inside braces is skipped.
        /// A top-level statement ending in ; or } yields a parameter when it reads as type words,
        /// then a name, then ;, : or =. So "float4x4 World : WORLD;" declares World, while a
        /// function header fails at its parenthesis.
        /// </summary>
        public Effect(GraphicsDevice graphicsDevice, byte[] effectCode, CompilerOptions options, EffectPool pool)
        {
            string code = Comment.Replace(Encoding.UTF8.GetString(effectCode), " ");
            var statement = new StringBuilder();
            int depth = 0;
            foreach (char c in code)
            {
                if (c == '{') depth++;
                else if (c == '}') depth--;
                else if (depth == 0) statement.Append(c);
                if (depth == 0 && (c == ';' || c == '}'))
                {
                    Match m = Declaration.Match(statement.ToString());
                    if (m.Success) _parameters.Declare(m.Groups[1].Value);
                    statement.Clear();
                }
            }
        }

        public EffectParameterCollection Parameters { get { return _parameters; } }

        public void CommitChanges() { }
    }

    public class EffectParameterCollection
    {
        private readonly Dictionary<string, EffectParameter> _byName = new Dictionary<string, EffectParameter>();

        /// <summary>
        /// A declared initializer is dropped: reads give default(T) until SetValue, whereas XNA
        /// returns the value the effect declares.
        /// </summary>
        internal void Declare(string name) { _byName[name] = new EffectParameter(); }

        /// <summary>Nothing for a name that the effect does not declare.</summary>
        public EffectParameter this[string name]
        {
            get { EffectParameter p; return _byName.TryGetValue(name, out p) ? p : null; }
        }
    }

    public class EffectParameter
    {
        private object _value;

        internal EffectParameter() { }

        private T Get<T>() { return _value is T ? (T)_value : default(T); }

        public bool GetValueBoolean() { return Get<bool>(); }
        public int GetValueInt32() { return Get<int>(); }
        public float GetValueSingle() { return Get<float>(); }
        public Vector4 GetValueVector4() { return Get<Vector4>(); }
        public Texture2D GetValueTexture2D() { return Get<Texture2D>(); }
        public Matrix GetValueMatrix() { return Get<Matrix>(); }

        public void SetValue(bool value) { _value = value; }
        public void SetValue(int value) { _value = value; }
        public void SetValue(float value) { _value = value; }
        public void SetValue(Vector4 value) { _value = value; }
        public void SetValue(Texture2D value) { _value = value; }
        public void SetValue(Matrix value) { _value = value; }
    }

    public class ModelMeshPart
    {
        public Effect Effect { get; set; }
    }

    public class ModelMesh
    {
        public ModelMesh(params ModelMeshPart[] parts) { MeshParts = new ReadOnlyCollection<ModelMeshPart>(parts); }

        public ReadOnlyCollection<ModelMeshPart> MeshParts { get; private set; }

        public void Draw() { }
    }
}
