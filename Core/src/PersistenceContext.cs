/*
 * Declares, as abstract members only, the store an IPersistable saves into and loads from. Values
 * are keyed by a member-name string. They are written through one Write overload per value type
 * and read back through Read methods named after the type, with a Set variant for sequences. A
 * derived class owns the storage format and decides what CheckExists reports and what WriteError
 * does. Nothing in this class fixes a call order, or what a Read of a name that was never written
 * gives.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Core
{
    /// <summary>
    /// Where an IPersistable writes its members on save and reads them back on load.
    /// </summary>
    public abstract class PersistenceContext
    {
        /// <summary>
        /// The type being saved or loaded, and its version; each keeps the value set.
        /// </summary>
        public virtual Type CurrentType { get; set; }
        /// <summary>
        /// Nullable, so a context can tell a version that was never set (null) from version 0.
        /// </summary>
        public virtual int? TypeVersion { get; set; }

        /// <summary>
        /// Takes the same member-name key as the Write and Read methods; what counts as existing is
        /// left to the derived class.
        /// </summary>
        public abstract bool CheckExists(string member);
        /// <summary>
        /// Severity is a bare int with no range fixed here; its meaning belongs to the derived
        /// class.
        /// </summary>
        public abstract void WriteError(string errorString, int severity);

        /// <summary>
        /// Overload resolution picks by the argument's static type: Write("x", 1) goes to the int
        /// overload, 1.0 to double and 1f to float, and a List&lt;int&gt; to
        /// IEnumerable&lt;int&gt;. A bare null does not compile, because string, IPersistable,
        /// XElement and the sequence overloads are all candidates, so the caller must cast it.
        /// </summary>
        public abstract void Write(string member, bool value);
        public abstract void Write(string member, float value);
        public abstract void Write(string member, string value);
        public abstract void Write(string member, double value);
        public abstract void Write(string member, int value);
        public abstract void Write(string member, long value);
        public abstract void Write(string member, BoundingBox value);
        public abstract void Write(string member, BoundingSphere value);
        public abstract void Write(string member, Color value);
        public abstract void Write(string member, Matrix value);
        public abstract void Write(string member, Plane value);
        public abstract void Write(string member, Point value);
        public abstract void Write(string member, Rectangle value);
        public abstract void Write(string member, Vector2 value);
        public abstract void Write(string member, Vector3 value);
        public abstract void Write(string member, Vector4 value);
        /// <summary>
        /// An argument typed as a concrete IPersistable class lands here; a collection of them
        /// typed as IEnumerable&lt;IPersistable&gt; goes to the sequence overload below.
        /// </summary>
        public abstract void Write(string member, IPersistable value);
        public abstract void Write(string member, IEnumerable<bool> value);
        public abstract void Write(string member, IEnumerable<IPersistable> value);
        public abstract void Write(string member, IEnumerable<double> value);
        public abstract void Write(string member, IEnumerable<int> value);
        public abstract void Write(string member, IEnumerable<long> value);
        public abstract void Write(string member, IEnumerable<BoundingBox> value);
        public abstract void Write(string member, IEnumerable<BoundingSphere> value);
        public abstract void Write(string member, IEnumerable<Color> value);
        public abstract void Write(string member, IEnumerable<Matrix> value);
        public abstract void Write(string member, IEnumerable<Plane> value);
        public abstract void Write(string member, IEnumerable<Point> value);
        public abstract void Write(string member, IEnumerable<Rectangle> value);
        public abstract void Write(string member, IEnumerable<Vector2> value);
        public abstract void Write(string member, IEnumerable<Vector3> value);
        public abstract void Write(string member, IEnumerable<Vector4> value);
        public abstract void Write(string member, IEnumerable<float> value);
        public abstract void Write(string member, IEnumerable<string> value);
        public abstract void Write(string member, IEnumerable<XElement> value);
        public abstract void Write(string member, XElement value);

        /// <summary>
        /// C# cannot overload on return type alone, so each Read carries the type in its name:
        /// Single is float, Integer is int and Long is long. The Set readers return IEnumerable, so
        /// this contract promises no count or index.
        /// </summary>
        public abstract bool ReadBoolean(string member);
        public abstract long ReadLong(string member);
        public abstract double ReadDouble(string member);
        public abstract int ReadInteger(string member);
        public abstract float ReadSingle(string member);
        public abstract string ReadString(string member);
        public abstract BoundingBox ReadBoundingBox(string member);
        public abstract BoundingSphere ReadBoundingSphere(string member);
        public abstract Color ReadColor(string member);
        public abstract Matrix ReadMatrix(string member);
        public abstract Plane ReadPlane(string member);
        public abstract Point ReadPoint(string member);
        public abstract Rectangle ReadRectangle(string member);
        public abstract IEnumerable<bool> ReadBooleanSet(string member);
        public abstract Vector2 ReadVector2(string member);
        public abstract Vector3 ReadVector3(string member);
        public abstract Vector4 ReadVector4(string member);
        /// <summary>
        /// Returns the interface type, so the caller casts to the concrete class it expects.
        /// </summary>
        public abstract IPersistable ReadIPersistable(string member);
        public abstract IEnumerable<BoundingBox> ReadBoundingBoxSet(string member);
        public abstract IEnumerable<BoundingSphere> ReadBoundingSphereSet(string member);
        public abstract IEnumerable<Color> ReadColorSet(string member);
        public abstract IEnumerable<double> ReadDoubleSet(string member);
        public abstract IEnumerable<int> ReadIntegerSet(string member);
        public abstract IEnumerable<IPersistable> ReadIPersistableSet(string member);
        public abstract IEnumerable<long> ReadLongSet(string member);
        public abstract IEnumerable<Matrix> ReadMatrixSet(string member);
        public abstract IEnumerable<Plane> ReadPlaneSet(string member);
        public abstract IEnumerable<Point> ReadPointSet(string member);
        public abstract IEnumerable<Rectangle> ReadRectangleSet(string member);
        public abstract IEnumerable<float> ReadSingleSet(string member);
        public abstract IEnumerable<string> ReadStringSet(string member);
        public abstract IEnumerable<Vector2> ReadVector2Set(string member);
        public abstract IEnumerable<Vector3> ReadVector3Set(string member);
        public abstract IEnumerable<Vector4> ReadVector4Set(string member);
        public abstract XElement ReadXElement(string member);
    }
}
