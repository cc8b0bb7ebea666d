Imports System.Xml.Linq
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports System.Reflection
Imports Core
Imports System.Globalization

Public Class XmlContext
    Inherits PersistenceContext

#Region "General Purposes"

    Dim currentElement As XElement
    ''' <summary>
    ''' The invariant culture keeps "." as the decimal separator, so 1.5 is always written as "1.5"
    ''' and parses on any machine's locale.
    ''' </summary>
    Dim culture As System.Globalization.CultureInfo = CultureInfo.InvariantCulture

#Region "Common Operations"

    ''' <summary>
    ''' Checks if a member exists
    ''' </summary>
    Public Overrides Function CheckExists(ByVal member As String) As Boolean
        ' A member counts as present if it was written either as an attribute (simple values) or
        ' as a child element (objects and lists).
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

    Public Overrides Sub Write(ByVal member As String, ByVal value As Boolean)
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Single)
        currentElement.SetAttributeValue(member, value.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As String)
        ' Nothing writes no attribute at all. ReadString on that member then fails, because the
        ' attribute is missing.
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

    ''' <summary>
    ''' Layout: Min X, Y, Z, then Max X, Y, Z, separated by " ; ".
    ''' </summary>
    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.BoundingBox)
        currentElement.SetAttributeValue(member, value.Min.X.ToString(culture) & " ; " & value.Min.Y.ToString(culture) & " ; " & value.Min.Z.ToString(culture) & " ; " & _
                                                             value.Max.X.ToString(culture) & " ; " & value.Max.Y.ToString(culture) & " ; " & value.Max.Z.ToString(culture))
    End Sub

    ''' <summary>
    ''' Layout: centre X, Y, Z, then radius.
    ''' </summary>
    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.BoundingSphere)
        currentElement.SetAttributeValue(member, value.Center.X.ToString(culture) & " ; " & value.Center.Y.ToString(culture) & " ; " & value.Center.Z.ToString(culture) & " ; " & _
                                                             value.Radius.ToString(culture))
    End Sub

    ''' <summary>
    ''' Written in A, R, G, B order. For example, A=255, R=10, G=20, B=30 gives "255 ; 10 ; 20 ;
    ''' 30".
    ''' </summary>
    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Graphics.Color)
        currentElement.SetAttributeValue(member, value.A.ToString(culture) & " ; " & value.R.ToString(culture) & " ; " & value.G.ToString(culture) & " ; " & value.B.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Matrix)

    End Sub

    ''' <summary>
    ''' Layout: normal X, Y, Z, then D.
    ''' </summary>
    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Plane)
        currentElement.SetAttributeValue(member, value.Normal.X.ToString(culture) & " ; " & value.Normal.Y.ToString(culture) & " ; " & _
                                                             value.Normal.Z.ToString(culture) & " ; " & value.D.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Point)
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture))
    End Sub

    ''' <summary>
    ''' Layout: X, Y, Width, Height.
    ''' </summary>
    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Rectangle)
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture) & " ; " & _
                                                             value.Width.ToString(culture) & " ; " & value.Height.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Vector2)
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Vector3)
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture) & " ; " & value.Z.ToString(culture))
    End Sub
    Public Overrides Sub Write(ByVal member As String, ByVal value As Microsoft.Xna.Framework.Vector4)
        currentElement.SetAttributeValue(member, value.X.ToString(culture) & " ; " & value.Y.ToString(culture) & " ; " & value.Z.ToString(culture) & " ; " & value.W.ToString(culture))
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As Core.IPersistable)
        ' Wraps the object in an element named after the member, holding one child. The child
        ' starts as "Persistable" and is renamed only when CurrentType is set while it is current.
        ' ReadIPersistable looks the child's name up as a type name, so an object whose Save never
        ' sets CurrentType cannot be read back.
        If value Is Nothing Then Return

        Dim element As New XElement(member)
        Dim child As New XElement("Persistable")
        element.Add(child)
        currentElement.Add(element)

        ' currentElement is swapped so the object's Save writes into its own child. It must be
        ' restored afterwards so the next member goes back on the parent.
        Dim earlier As XElement = currentElement
        currentElement = child
        value.Save(Me)
        currentElement = earlier
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Boolean))

    End Sub

    ''' <summary>
    ''' Unlike the single-object overload, Nothing is not skipped, and iterating it throws. An empty
    ''' list still writes the member element with IsArray and no children, which reads back as an
    ''' empty list.
    ''' </summary>
    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Core.IPersistable))
        Dim element As New XElement(member)
        element.SetAttributeValue("IsArray", True)
        currentElement.Add(element)

        Dim earlier As XElement = currentElement
        ' Each item gets its own child element in list order. Reading returns the items in the
        ' same document order.
        For Each item In value
            Dim child As New XElement("Persistable")
            element.Add(child)
            currentElement = child
            item.Save(Me)
        Next
        currentElement = earlier
    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Double))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Integer))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Long))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingBox))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingSphere))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Graphics.Color))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Matrix))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Plane))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Point))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Rectangle))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector2))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector3))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector4))

    End Sub
    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of Single))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of String))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Collections.Generic.IEnumerable(Of System.Xml.Linq.XElement))

    End Sub

    Public Overrides Sub Write(ByVal member As String, ByVal value As System.Xml.Linq.XElement)

    End Sub

#End Region

#Region "Persistence version & type"

    Public Overrides Property CurrentType() As System.Type
        Get
            Return MyBase.CurrentType
        End Get
        Set(ByVal value As System.Type)
            MyBase.CurrentType = value
            OnTypeChange()
        End Set
    End Property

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
        ' Type full names become XML element names, so they must be valid XML names. A nested
        ' type's "+" is not allowed in an element name.
        CurrentElement.Name = CurrentType.FullName
        CurrentElement.SetAttributeValue("TypeID", CurrentType.GUID.ToString)
    End Sub

    Private Sub OnVersionChange()
        ' With no version, -1 is written, so the attribute is always present once TypeVersion is
        ' set.
        CurrentElement.SetAttributeValue("TypeVersion", If(TypeVersion.HasValue, TypeVersion.Value, -1))
    End Sub

#End Region

#Region "Constructors"

    'Constructors
    Public Sub New()
        ' currentElement stays Nothing here, so reads and writes need a context built with a root.
        InitializeTypesInfo()
    End Sub

    ''' <summary>
    ''' The root becomes the current element. Type, version and simple members of the top-level
    ''' object are written onto it, and it is renamed when CurrentType is set.
    ''' </summary>
    Public Sub New(ByVal root As XElement)
        currentElement = root

        InitializeTypesInfo()
    End Sub

    ''' <summary>
    ''' After a complete Save this is the root again, because every nested write restores the
    ''' previous element.
    ''' </summary>
    Public Function GetCurrentElement() As XElement
        Return currentElement
    End Function

#End Region

#Region "Type Search"

    Dim types As New Dictionary(Of String, Type)

    ''' <summary>
    ''' Scans only the assemblies loaded when this context is built, and only their public types.
    ''' GetInterface matches the interface by simple name. Two IPersistable types with the same full
    ''' name make Add throw.
    ''' </summary>
    Private Sub InitializeTypesInfo()
        'Find all assemblies
        Dim assemblies As Assembly() = AppDomain.CurrentDomain.GetAssemblies

        'Go through all exported types from all assemblies, searching for the ones that implement IPersistable
        Dim allTypes As New List(Of Type)
        For Each assembly In assemblies
            Dim exportedTypes = From t In assembly.GetExportedTypes Where Not t.GetInterface("IPersistable") Is Nothing Select t

            For Each type In exportedTypes
                types.Add(type.FullName, type)
            Next
        Next
    End Sub

    Private Function FindType(ByVal fullName As String) As Type
        ' An element name with no registered type throws KeyNotFoundException, for example a child
        ' still named "Persistable".
        Return types(fullName)
    End Function

#End Region

#Region "Reading"

    Public Overrides Function ReadBoolean(ByVal member As String) As Boolean
        ' Boolean.Parse ignores case, so the "True" and "False" written by Write read back
        ' directly.
        Return Boolean.Parse(currentElement.Attribute(member).Value.Trim)
    End Function

    Public Overrides Function ReadLong(ByVal member As String) As Long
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
        ' Leading and trailing whitespace is trimmed, so such strings do not round-trip exactly.
        Return currentElement.Attribute(member).Value.Trim
    End Function

    Public Overrides Function ReadBoundingBox(ByVal member As String) As Microsoft.Xna.Framework.BoundingBox

    End Function

    Public Overrides Function ReadBoundingSphere(ByVal member As String) As Microsoft.Xna.Framework.BoundingSphere

    End Function

    Public Overrides Function ReadColor(ByVal member As String) As Microsoft.Xna.Framework.Graphics.Color
        Dim data As String = currentElement.Attribute(member).Value
        Dim values() As String = data.Split(";"c)

        ' Split on ";" and Trim strip the spaces around each separator. Index 0 is alpha, so
        ' values are reordered into Color's (R, G, B, A) arguments. Fewer than four parts throws
        ' IndexOutOfRangeException.
        Return New Color(CByte(values(1).Trim), CByte(values(2).Trim), CByte(values(3).Trim), CByte(values(0).Trim))
    End Function

    Public Overrides Function ReadMatrix(ByVal member As String) As Microsoft.Xna.Framework.Matrix

    End Function

    Public Overrides Function ReadPlane(ByVal member As String) As Microsoft.Xna.Framework.Plane

    End Function

    Public Overrides Function ReadPoint(ByVal member As String) As Microsoft.Xna.Framework.Point

    End Function

    Public Overrides Function ReadRectangle(ByVal member As String) As Microsoft.Xna.Framework.Rectangle

    End Function

    Public Overrides Function ReadBooleanSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Boolean)

    End Function

    Public Overrides Function ReadVector2(ByVal member As String) As Microsoft.Xna.Framework.Vector2

    End Function

    Public Overrides Function ReadVector3(ByVal member As String) As Microsoft.Xna.Framework.Vector3

    End Function

    Public Overrides Function ReadVector4(ByVal member As String) As Microsoft.Xna.Framework.Vector4

    End Function
    ''' <summary>
    ''' The member element must exist and its first node must be an element. A value written as
    ''' Nothing leaves no element, so check CheckExists first. The type needs a public parameterless
    ''' constructor for Activator.CreateInstance.
    ''' </summary>
    Public Overrides Function ReadIPersistable(ByVal member As String) As Core.IPersistable
        Dim element As XElement = currentElement.Element(member)
        Dim child As XElement = element.FirstNode
        Dim value As IPersistable = Activator.CreateInstance(FindType(child.Name.LocalName))

        Dim earlier As XElement = currentElement
        currentElement = child
        value.Load(Me)
        currentElement = earlier

        Return value
    End Function

    Public Overrides Function ReadBoundingBoxSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingBox)

    End Function

    Public Overrides Function ReadBoundingSphereSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.BoundingSphere)

    End Function

    Public Overrides Function ReadColorSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Graphics.Color)

    End Function

    Public Overrides Function ReadDoubleSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Double)

    End Function

    Public Overrides Function ReadIntegerSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Integer)

    End Function

    Public Overrides Function ReadIPersistableSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Core.IPersistable)
        Dim element As XElement = currentElement.Element(member)
        Dim list As New List(Of IPersistable)

        ' Every child element is loaded whatever its name. The IsArray attribute written by the
        ' list overload is not checked here.
        For Each child In element.Elements
            Dim value As IPersistable = Activator.CreateInstance(FindType(child.Name.LocalName))

            Dim earlier As XElement = currentElement
            currentElement = child
            value.Load(Me)
            currentElement = earlier
            list.Add(value)
        Next

        Return list
    End Function

    Public Overrides Function ReadLongSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Long)

    End Function

    Public Overrides Function ReadMatrixSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Matrix)

    End Function

    Public Overrides Function ReadPlaneSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Plane)

    End Function

    Public Overrides Function ReadPointSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Point)

    End Function

    Public Overrides Function ReadRectangleSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Rectangle)

    End Function
    Public Overrides Function ReadSingleSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Single)

    End Function
    Public Overrides Function ReadStringSet(ByVal member As String) As System.Collections.Generic.IEnumerable(Of String)

    End Function
    Public Overrides Function ReadVector2Set(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector2)

    End Function

    Public Overrides Function ReadVector3Set(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector3)

    End Function

    Public Overrides Function ReadVector4Set(ByVal member As String) As System.Collections.Generic.IEnumerable(Of Microsoft.Xna.Framework.Vector4)

    End Function

    Public Overrides Function ReadXElement(ByVal member As String) As System.Xml.Linq.XElement
        Return Nothing
    End Function

#End Region

End Class
