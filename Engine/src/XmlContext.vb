' Saves and loads IPersistable objects as an XML tree through the PersistenceContext write and
' read overloads. Every call acts on one cursor, currentElement. Simple values become attributes
' of the cursor, math and color structures become one attribute holding their numbers joined by "
' ; ", and sets and nested objects become child elements. Nested saves and loads move the cursor
' to a child, let the object's Save or Load call back into this context, and then put the cursor
' back, so calls must stay strictly nested. Setting CurrentType renames the cursor element to the
' encoded type name, which loading maps back to a Type through a table built from the loaded
' assemblies at construction.
Imports System.Xml.Linq
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports System.Reflection
Imports Core
Imports System.Globalization

''' <summary>
''' Keeps CurrentType and TypeVersion in PersistenceContext and adds the XML side effects of setting
''' them.
''' </summary>
Public Class XmlContext
    Inherits PersistenceContext

#Region "General Purposes"

    ''' <summary>
    ''' The element that every Write and Read overload acts on. Nested writes and reads swap it to a
    ''' child and then restore it, so after a top-level call it is back on the element it started
    ''' on.
    ''' </summary>
    Dim currentElement As XElement
    ''' <summary>
    ''' Numbers are formatted and parsed with the invariant culture, so a file written where the
    ''' decimal separator is a comma still reads back: 1.5 is stored as "1.5", not "1,5".
    ''' </summary>
    Dim culture As System.Globalization.CultureInfo = CultureInfo.InvariantCulture

#Region "Common Operations"

    ''' <summary>
    ''' Checks if a member exists
    ''' </summary>
    Public Overrides Function CheckExists(ByVal member As String) As Boolean
        ' A member counts as present when it is either an attribute (simple and structure values)
        ' or a child element (sets, nested objects, XElements) of the current element. The result
        ' is False only when both lookups fail.
        If currentElement.Attribute(member) Is Nothing Then
            If currentElement.Element(member) Is Nothing Then
                Return False
            End If
        End If

        Return True
    End Function

    Public Overrides Sub WriteError(ByVal errorString As String, ByVal severity As Integer)
        'Not needed right now
    End Sub

    ''' <summary>
    ''' Helper function
    ''' </summary>
    Private Sub BeginWriting(ByVal parent As XElement, ByVal persistable As IPersistable)
        Dim e As New XElement(CurrentType.FullName)
        e.SetAttributeValue("Version", TypeVersion)
    End Sub

#End Region

#End Region

#Region "Write Operations"

    ''' <summary>
    ''' SetAttributeValue replaces an attribute of the same name, so writing one member twice keeps
    ''' only the last value. Booleans are stored as "True" or "False", which Boolean.Parse in
    ''' ReadBoolean accepts.
    ''' </summary>
    Public Overrides Sub Write(ByVal member As String, ByVal value As Boolean)
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Single)
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As String)
        ' A null string adds no attribute. CheckExists then reports the member missing, and
        ' ReadString for it throws a NullReferenceException on the absent attribute.
        If value Is Nothing Then Return
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Double)
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Integer)
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Long)
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.BoundingBox)
        ' Min comes first, then Max. A box from (1,2,3) to (4,5,6) is stored as "1 ; 2 ; 3 ; 4 ; 5
        ' ; 6", and ReadBoundingBox takes parts 0 to 2 as Min and parts 3 to 5 as Max.
        currentElement.SetAttributeValue(member, value.Min.X.ToString(culture) & " ; " & value.Min.Y.ToString(culture) & " ; " & value.Min.Z.ToString(culture) & " ; " & _
                                                             value.Max.X.ToString(culture) & " ; " & value.Max.Y.ToString(culture) & " ; " & value.Max.Z.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.BoundingSphere)
        ' Center first, radius last. Center (0,1,2) with radius 5 becomes "0 ; 1 ; 2 ; 5", and
        ' ReadBoundingSphere uses part 3 as the radius.
        currentElement.SetAttributeValue(member, value.Center.X.ToString(culture) & " ; " & value.Center.Y.ToString(culture) & " ; " & value.Center.Z.ToString(culture) & " ; " & _
                                                             value.Radius.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Graphics.Color)
        ' Alpha is stored first, not last. A=255, R=10, G=20, B=30 becomes "255 ; 10 ; 20 ; 30",
        ' and ReadColor reorders parts 1, 2, 3, 0 back into R, G, B, A.
        currentElement.SetAttributeValue(member, value.A.ToString(culture) & " ; " & value.R.ToString(culture) & " ; " & value.G.ToString(culture) & " ; " & value.B.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Matrix)
        ' Sixteen numbers, row by row from M11 to M44. ReadMatrix passes them to the Matrix
        ' constructor in this same order.
        currentElement.SetAttributeValue(member, value.M11.ToString(culture) & " ; " & value.M12.ToString(culture) & " ; " & value.M13.ToString(culture) & " ; " & value.M14.ToString(culture) & " ; " & _
                                                             value.M21.ToString(culture) & " ; " & value.M22.ToString(culture) & " ; " & value.M23.ToString(culture) & " ; " & value.M24.ToString(culture) & " ; " & _
                                                             value.M31.ToString(culture) & " ; " & value.M32.ToString(culture) & " ; " & value.M33.ToString(culture) & " ; " & value.M34.ToString(culture) & " ; " & _
                                                             value.M41.ToString(culture) & " ; " & value.M42.ToString(culture) & " ; " & value.M43.ToString(culture) & " ; " & value.M44.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Plane)
        ' The three normal components come first, then D. ReadPlane rebuilds the normal from parts
        ' 0 to 2.
        currentElement.SetAttributeValue(member, value.Normal.X.ToString(culture) & " ; " & value.Normal.Y.ToString(culture) & " ; " & _
                                                             value.Normal.Z.ToString(culture) & " ; " & value.D.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Point)
        ' Stored as "X ; Y" and read back with Integer.Parse, so the parts must stay whole
        ' numbers.
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Rectangle)
        ' Order is X, Y, Width, Height. Rectangle (10,20,30,40) becomes "10 ; 20 ; 30 ; 40".
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture) & " ; " & _
                                                             value.Width.ToString(culture) & " ; " & value.Height.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Vector2)
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Vector3)
        ' Components in X, Y, Z order; the Vector2 and Vector4 overloads follow the same layout
        ' with two and four parts.
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture) & " ; " & value.Z.ToString(culture))
    End Sub
    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Vector4)
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture) & " ; " & value.Z.ToString(culture) & " ; " & value.W.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Core.IPersistable)
        ' A null object writes nothing, so CheckExists returns False for the member and
        ' ReadIPersistable cannot find its element.
        If value Is Nothing Then Return

        ' Builds <member><Persistable/></member>. ReadIPersistable later resolves the object's
        ' type from the inner element's name, so that name must become a registered type name
        ' through CurrentType while the inner element is current.
        Dim element As New XElement(member)
        Dim child As New XElement("Persistable")
        element.Add(child)
        currentElement.Add(element)

        ' The cursor moves to the inner element so that every Write made by value.Save lands
        ' inside it. Restoring it afterwards keeps later members on the parent.
        Dim earlier As XElement = currentElement
        currentElement = child
        value.Save(Me)
        currentElement = earlier
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Boolean))
        ' WriteSet has already moved the cursor to the item's element, so writing under "Value"
        ' sets that element's Value attribute. The other value-set overloads below repeat this
        ' with their own types.
        WriteSet(Of Boolean)(member, value, Sub(item) Write("Value", item))
    End Sub

    ''' <summary>
    ''' A value set is a child element named after the member with IsArray, holding one Item
    ''' element per value in order; each value is written as the Item's Value attribute.
    ''' </summary>
    Private Sub WriteSet(Of T)(ByVal member As String, ByVal values As System.Collections.Generic.IEnumerable(Of T), ByVal writeValue As Action(Of T))
        Dim element As New XElement(member)
        ' IsArray marks the element as a set; ReadSet does not consult it and reads whatever child
        ' elements are present.
        element.SetAttributeValue("IsArray", True)
        currentElement.Add(element)

        Dim earlier As XElement = currentElement
        ' An empty sequence yields a member element with no Item children, which ReadSet reads
        ' back as an empty list.
        For Each value In values
            Dim child As New XElement("Item")
            element.Add(child)
            currentElement = child
            writeValue(value)
        Next
        ' The cursor is restored only after the loop completes. An exception inside writeValue
        ' leaves it on the last Item.
        currentElement = earlier
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Core.IPersistable))
        ' Same layout as WriteSet, but each item gets a Persistable element and saves itself into
        ' it. ReadIPersistableSet reads the type from each child's name, so that name must become
        ' a registered type name while the child is current.
        Dim element As New XElement(member)
        element.SetAttributeValue("IsArray", True)
        currentElement.Add(element)

        Dim earlier As XElement = currentElement
        For Each item In value
            Dim child As New XElement("Persistable")
            element.Add(child)
            currentElement = child
            item.Save(Me)
        Next
        currentElement = earlier
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Double))
        WriteSet(Of Double)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Integer))
        WriteSet(Of Integer)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Long))
        WriteSet(Of Long)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingBox))
        WriteSet(Of BoundingBox)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingSphere))
        WriteSet(Of BoundingSphere)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Graphics.Color))
        WriteSet(Of Color)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Matrix))
        WriteSet(Of Matrix)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Plane))
        WriteSet(Of Plane)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Point))
        WriteSet(Of Point)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Rectangle))
        WriteSet(Of Rectangle)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector2))
        WriteSet(Of Vector2)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector3))
        WriteSet(Of Vector3)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector4))
        WriteSet(Of Vector4)(member, value, Sub(item) Write("Value", item))
    End Sub
    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Single))
        WriteSet(Of Single)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of String))
        WriteSet(Of String)(member, value, Sub(item) Write("Value", item))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of System.Xml.Linq.XElement))
        ' The cursor is not moved here. Each item is copied by the XElement copy constructor, so
        ' the caller's elements are not moved out of their own trees.
        Dim element As New XElement(member)
        element.SetAttributeValue("IsArray", True)
        For Each item In value
            element.Add(New XElement(item))
        Next
        currentElement.Add(element)
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Xml.Linq.XElement)
        ' A copy goes inside a child element named after the member; ReadXElement returns it.
        currentElement.Add(New XElement(member, New XElement(value)))
    End Sub

#End Region

#Region "Persistence version & type"

    ''' <summary>
    ''' Setting the type renames whatever element is current at that moment, so it affects the
    ''' element of the object being written only while that element is the cursor.
    ''' </summary>
    Public Overrides Property CurrentType() As System.Type
        Get
            Return MyBase.CurrentType
        End Get
        Set(ByVal value As System.Type)
            MyBase.CurrentType = value
            OnTypeChange()
        End Set
    End Property

    ''' <summary>
    ''' Setting the version records it as an attribute of the current element, under the same timing
    ''' rule as CurrentType.
    ''' </summary>
    Public Overrides Property TypeVersion() As System.Nullable(Of Integer)
        Get
            Return MyBase.TypeVersion
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            MyBase.TypeVersion = value
            OnVersionChange()
        End Set
    End Property

    Private Sub OnTypeChange()
        ' Type full names become XML element names. Characters not allowed in a name, such as a
        ' nested type's "+", are encoded here and decoded again by FindType.
        CurrentElement.Name = System.Xml.XmlConvert.EncodeLocalName(CurrentType.FullName)
        ' The type's GUID is stored next to the name as TypeID. Loading here finds the type by
        ' name only.
        CurrentElement.SetAttributeValue("TypeID", CurrentType.GUID.ToString)
    End Sub

    Private Sub OnVersionChange()
        ' A missing version is stored as -1: Nothing gives TypeVersion="-1", and 3 gives
        ' TypeVersion="3".
        CurrentElement.SetAttributeValue("TypeVersion", If(TypeVersion.HasValue, TypeVersion.Value, -1))
    End Sub

#End Region

#Region "Constructors"

    'Constructors
    Public Sub New()
        ' Only the type table is built here. No current element is set, so reads and writes need
        ' the constructor that takes a root.
        InitializeTypesInfo()
    End Sub

    Public Sub New(ByVal root As XElement)
        ' The given root becomes the cursor. Writes add attributes and children to it, and reads
        ' look members up on it.
        currentElement = root

        InitializeTypesInfo()
    End Sub

    ''' <summary>
    ''' Because nested calls restore the cursor, after a complete top-level Write or Read this
    ''' returns the root with everything written under it.
    ''' </summary>
    Public Function GetCurrentElement() As XElement
        Return currentElement
    End Function

#End Region

#Region "Type Search"

    ''' <summary>
    ''' Maps a type's full name to the Type, for every public type found to implement an interface
    ''' named IPersistable.
    ''' </summary>
    Dim types As New Dictionary(Of String, Type)

    ''' <summary>
    ''' Scans only the assemblies already loaded when the context is constructed. Types from
    ''' assemblies loaded later are not in the table, and FindType cannot resolve them.
    ''' </summary>
    Private Sub InitializeTypesInfo()
        'Find all assemblies
        Dim assemblies As Assembly() = AppDomain.CurrentDomain.GetAssemblies

        'Go through all exported types from all assemblies, searching for the ones that implement IPersistable
        Dim allTypes As New List(Of Type)
        For Each assembly In assemblies
            ' GetInterface matches by interface name. GetExportedTypes returns public types only,
            ' so non-public persistable types are never registered.
            Dim exportedTypes = From t In assembly.GetExportedTypes Where Not t.GetInterface("IPersistable") Is Nothing Select t

            For Each type In exportedTypes
                ' Dictionary.Add throws an ArgumentException when two loaded assemblies export
                ' types with the same full name.
                types.Add(type.FullName, type)
            Next
        Next
    End Sub

    Private Function FindType(ByVal fullName As String) As Type
        ' Reverses EncodeLocalName: the plus in Outer+Inner, stored as _x002B_, becomes "+" again
        ' before the lookup. A name missing from the table throws a KeyNotFoundException.
        Return types(System.Xml.XmlConvert.DecodeName(fullName))
    End Function

#End Region

#Region "Reading"

    ''' <summary>
    ''' Splits a value written in the " ; " layout into its trimmed parts.
    ''' </summary>
    Private Function ReadParts(ByVal member As String) As String()
        ' Splits on the semicolon and trims, so "1 ; 2" gives "1" and "2". A missing attribute
        ' throws a NullReferenceException before the split.
        Return (From part In currentElement.Attribute(member).Value.Split(";"c) Select part.Trim).ToArray
    End Function

    Private Function ReadSingles(ByVal member As String) As Single()
        ' Each part is parsed as a Single with the invariant culture. The structure readers then
        ' pick parts by index, so a value with too few parts fails with an index error.
        Return (From part In ReadParts(member) Select Single.Parse(part, culture)).ToArray
    End Function

    ''' <summary>
    ''' Reads each Item of a value set written by WriteSet, in document order.
    ''' </summary>
    Private Function ReadSet(Of T)(ByVal member As String, ByVal readValue As Func(Of String, T)) As System.Collections.Generic.IEnumerable(Of T)
        ' Reads back the layout written by WriteSet. Each child of the member element becomes the
        ' cursor while readValue reads its Value attribute.
        Dim list As New List(Of T)
        Dim earlier As XElement = currentElement
        ' Every child element is read, whatever its name. A missing member element throws a
        ' NullReferenceException on the Nothing returned by Element.
        For Each child In currentElement.Element(member).Elements
            currentElement = child
            list.Add(readValue("Value"))
        Next
        ' The cursor is restored only after all items are read. An exception in readValue leaves
        ' it on the failing child.
        currentElement = earlier
        Return list
    End Function

    Public Overrides Function ReadBoolean(ByVal member As String) As Boolean
        ' Trimming tolerates whitespace around the stored text. Boolean.Parse then accepts "True"
        ' or "False" in any letter case.
        Return Boolean.Parse(currentElement.Attribute(member).Value.Trim)
    End Function

    Public Overrides Function ReadLong(ByVal member As String) As Long
        ' Parsed with the same invariant culture used when writing. Text outside the range of Long
        ' throws an OverflowException.
        Return Long.Parse(currentElement.Attribute(member).Value.Trim, culture)
    End Function

    Public Overrides Function ReadDouble(ByVal member As String) As Double
        Return Double.Parse(currentElement.Attribute(member).Value.Trim, culture)
    End Function

    Public Overrides Function ReadInteger(ByVal member As String) As Integer
        Return Integer.Parse(currentElement.Attribute(member).Value.Trim, culture)
    End Function

    Public Overrides Function ReadSingle(ByVal member As String) As Single
        Return Single.Parse(currentElement.Attribute(member).Value.Trim, culture)
    End Function

    Public Overrides Function ReadString(ByVal member As String) As String
        ' Leading and trailing spaces are trimmed here, so a string written as " a " reads back as
        ' "a".
        Return currentElement.Attribute(member).Value.Trim
    End Function

    Public Overrides Function ReadBoundingBox(ByVal member As String) As Microsoft.Xna.Framework.BoundingBox
        Dim v() As Single = ReadSingles(member)
        ' Parts 0 to 2 become Min and parts 3 to 5 become Max, matching the order written.
        Return New BoundingBox(New Vector3(v(0), v(1), v(2)), New Vector3(v(3), v(4), v(5)))
    End Function

    Public Overrides Function ReadBoundingSphere(ByVal member As String) As Microsoft.Xna.Framework.BoundingSphere
        Dim v() As Single = ReadSingles(member)
        Return New BoundingSphere(New Vector3(v(0), v(1), v(2)), v(3))
    End Function

    Public Overrides Function ReadColor(ByVal member As String) As Microsoft.Xna.Framework.Graphics.Color
        Dim data As String = currentElement.Attribute(member).Value
        Dim values() As String = data.Split(";"c)

        ' Parts are stored as A ; R ; G ; B. CByte converts each trimmed part and throws for text
        ' outside 0 to 255.
        Return New Color(CByte(values(1).Trim), CByte(values(2).Trim), CByte(values(3).Trim), CByte(values(0).Trim))
    End Function

    Public Overrides Function ReadMatrix(ByVal member As String) As Microsoft.Xna.Framework.Matrix
        Dim v() As Single = ReadSingles(member)
        ' Parts 0 to 15 map to M11 through M44 row by row, the same order the Matrix writer uses.
        Return New Matrix(v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12), v(13), v(14), v(15))
    End Function

    Public Overrides Function ReadPlane(ByVal member As String) As Microsoft.Xna.Framework.Plane
        Dim v() As Single = ReadSingles(member)
        ' Parts 0 to 2 form the normal and part 3 is D.
        Return New Plane(New Vector3(v(0), v(1), v(2)), v(3))
    End Function

    Public Overrides Function ReadPoint(ByVal member As String) As Microsoft.Xna.Framework.Point
        Dim values() As String = ReadParts(member)
        ' Points use Integer.Parse, so a stored "1.5" throws a FormatException here.
        Return New Point(Integer.Parse(values(0), culture), Integer.Parse(values(1), culture))
    End Function

    Public Overrides Function ReadRectangle(ByVal member As String) As Microsoft.Xna.Framework.Rectangle
        Dim values() As String = ReadParts(member)
        ' Parts in X, Y, Width, Height order, as written.
        Return New Rectangle(Integer.Parse(values(0), culture), Integer.Parse(values(1), culture), Integer.Parse(values(2), culture), Integer.Parse(values(3), culture))
    End Function

    Public Overrides Function ReadBooleanSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Boolean)
        ' ReadBoolean is called with "Value" while each Item is the cursor, reading that Item's
        ' attribute. The other typed set readers work the same way.
        Return ReadSet(Of Boolean)(member, AddressOf ReadBoolean)
    End Function

    Public Overrides Function ReadVector2(ByVal member As String) As Microsoft.Xna.Framework.Vector2
        Dim v() As Single = ReadSingles(member)
        Return New Vector2(v(0), v(1))
    End Function

    Public Overrides Function ReadVector3(ByVal member As String) As Microsoft.Xna.Framework.Vector3
        Dim v() As Single = ReadSingles(member)
        Return New Vector3(v(0), v(1), v(2))
    End Function

    Public Overrides Function ReadVector4(ByVal member As String) As Microsoft.Xna.Framework.Vector4
        Dim v() As Single = ReadSingles(member)
        Return New Vector4(v(0), v(1), v(2), v(3))
    End Function
    Public Overrides Function ReadIPersistable(ByVal member As String) As Core.IPersistable
        Dim element As XElement = currentElement.Element(member)
        ' FirstNode converts implicitly to XElement. The member's first node must be the nested
        ' object's element; text or a comment there throws an InvalidCastException.
        Dim child As XElement = element.FirstNode
        ' The element name, decoded, selects the type. Activator.CreateInstance needs a public
        ' parameterless constructor and throws a MissingMethodException without one.
        Dim value As IPersistable = Activator.CreateInstance(FindType(child.Name.LocalName))

        Dim earlier As XElement = currentElement
        currentElement = child
        ' Load runs with the nested element as cursor, so the object reads its own members from
        ' it.
        value.Load(Me)
        currentElement = earlier

        Return value
    End Function

    Public Overrides Function ReadBoundingBoxSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingBox)
        Return ReadSet(Of Microsoft.Xna.Framework.BoundingBox)(member, AddressOf ReadBoundingBox)
    End Function

    Public Overrides Function ReadBoundingSphereSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingSphere)
        Return ReadSet(Of Microsoft.Xna.Framework.BoundingSphere)(member, AddressOf ReadBoundingSphere)
    End Function

    Public Overrides Function ReadColorSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Graphics.Color)
        Return ReadSet(Of Microsoft.Xna.Framework.Graphics.Color)(member, AddressOf ReadColor)
    End Function

    Public Overrides Function ReadDoubleSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Double)
        Return ReadSet(Of Double)(member, AddressOf ReadDouble)
    End Function

    Public Overrides Function ReadIntegerSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Integer)
        Return ReadSet(Of Integer)(member, AddressOf ReadInteger)
    End Function

    Public Overrides Function ReadIPersistableSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Core.IPersistable)
        Dim element As XElement = currentElement.Element(member)
        Dim list As New List(Of IPersistable)

        ' Each child element becomes one object, in document order. An empty member element yields
        ' an empty list.
        For Each child In element.Elements
            Dim value As IPersistable = Activator.CreateInstance(FindType(child.Name.LocalName))

            Dim earlier As XElement = currentElement
            currentElement = child
            ' As in ReadIPersistable, each object loads with its own element as the cursor, and
            ' the parent is restored before the next child.
            value.Load(Me)
            currentElement = earlier
            list.Add(value)
        Next

        Return list
    End Function

    Public Overrides Function ReadLongSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Long)
        Return ReadSet(Of Long)(member, AddressOf ReadLong)
    End Function

    Public Overrides Function ReadMatrixSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Matrix)
        Return ReadSet(Of Microsoft.Xna.Framework.Matrix)(member, AddressOf ReadMatrix)
    End Function

    Public Overrides Function ReadPlaneSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Plane)
        Return ReadSet(Of Microsoft.Xna.Framework.Plane)(member, AddressOf ReadPlane)
    End Function

    Public Overrides Function ReadPointSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Point)
        Return ReadSet(Of Microsoft.Xna.Framework.Point)(member, AddressOf ReadPoint)
    End Function

    Public Overrides Function ReadRectangleSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Rectangle)
        Return ReadSet(Of Microsoft.Xna.Framework.Rectangle)(member, AddressOf ReadRectangle)
    End Function
    Public Overrides Function ReadSingleSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Single)
        ' Each Item's Value attribute is parsed as a Single with the invariant culture.
        Return ReadSet(Of Single)(member, AddressOf ReadSingle)
    End Function
    Public Overrides Function ReadStringSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of String)
        ' ReadString trims each Item's value, so surrounding spaces in set entries are lost.
        Return ReadSet(Of String)(member, AddressOf ReadString)
    End Function
    Public Overrides Function ReadVector2Set(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector2)
        ' Each Item holds a "X ; Y" attribute that ReadVector2 splits, and the Vector3 and Vector4
        ' sets follow the same pattern.
        Return ReadSet(Of Microsoft.Xna.Framework.Vector2)(member, AddressOf ReadVector2)
    End Function

    Public Overrides Function ReadVector3Set(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector3)
        Return ReadSet(Of Microsoft.Xna.Framework.Vector3)(member, AddressOf ReadVector3)
    End Function

    Public Overrides Function ReadVector4Set(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector4)
        Return ReadSet(Of Microsoft.Xna.Framework.Vector4)(member, AddressOf ReadVector4)
    End Function

    Public Overrides Function ReadXElement(ByVal member As String) As System.Xml.Linq.XElement
        ' Returns the stored node itself, still attached to this tree, not a copy, so changes to
        ' it alter the loaded document.
        Return currentElement.Element(member).FirstNode
    End Function

#End Region

End Class
