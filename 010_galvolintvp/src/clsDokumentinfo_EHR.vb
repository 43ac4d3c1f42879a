' Data classes for XML serialization under one namespace, also exposed to COM through their GUID,
' ProgId and implemented interfaces. Each value lives in a public double-underscore field that
' carries the XmlElement mapping, while the same-named property is XmlIgnore'd and wraps it, so
' each element is written once. Getters of object-typed members create the child on first read,
' and MakeSchemaCompliant uses those getters so that required children exist before serialization.
' Fields left Nothing are omitted from the output because IsNullable is False, and the Stichtag
' date is written only when its Specified flag is set.
#Region "Imports"

Imports galvolin.ra.routines
Imports galvolin.common.algor
Imports galvolin.common.ui
Imports galvolin.ra
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data

#End Region

''' <summary>
''' ClassInterfaceType.None gives COM clients no generated class interface, so they reach members
''' only through _Daten_Kommanditist and the other implemented interfaces.
''' </summary>
<System.Serializable(), System.Runtime.InteropServices.Guid("2B82C3CA-80E7-4cf9-A070-23088678D9A3"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Daten_Kommanditist"), System.Xml.Serialization.XmlType(TypeName:="Daten_Kommanditist", Namespace:="http://www.xjustiz.de")> _
Public Class Daten_Kommanditist
    Inherits galvolin.tvp.T_Ref_Rollennummer

    Implements _Daten_Kommanditist

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Runs the base-class step first, then reads Hafteinlage through its property, which creates
    ''' an empty T_Geldbetrag when the field is Nothing, so the element is present in the output.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
        Me.Hafteinlage.MakeSchemaCompliant()
    End Sub

    ''' <summary>
    ''' Returns this same instance viewed through the _T_Ref_Rollennummer interface, so changes made
    ''' through it affect this object.
    ''' </summary>
    Public Overloads ReadOnly Property Ref_Rollennummer() As _T_Ref_Rollennummer
        Get
            Return DirectCast(Me, _T_Ref_Rollennummer)
        End Get
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the serializer from writing this property; the __Hafteinlage field below
    ''' carries the element mapping instead.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Hafteinlage() As T_Geldbetrag Implements _Daten_Kommanditist.Hafteinlage
        Get
            If (Me.__Hafteinlage Is Nothing) Then
                Me.__Hafteinlage = New T_Geldbetrag()
            End If
            Return Me.__Hafteinlage
        End Get
        Set(ByVal value As T_Geldbetrag)
            Me.__Hafteinlage = value
        End Set
    End Property

    ''' <summary>
    ''' Public so XmlSerializer can read and write it; EditorBrowsable Advanced hides it from
    ''' default member lists. Assigning Nothing here leaves the element out of the output.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Hafteinlage", IsNullable:=False, Type:=GetType(T_Geldbetrag), Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Hafteinlage As Global.galvolin.tvp.T_Geldbetrag
End Class
''' <summary>
''' Wraps a collection of T_Ref_Rolle members and forwards list operations to it, so the object can
''' be enumerated, indexed and edited like the collection itself.
''' </summary>
<System.Serializable(), System.Xml.Serialization.XmlType(TypeName:="Zusatz_EWIV", Namespace:="http://www.xjustiz.de")> _
Public Class Zusatz_EWIV

    <System.Xml.Serialization.XmlElement(ElementName:="Daten_Mitglied", IsNullable:=False, Type:=GetType(T_Ref_Rolle), Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Daten_MitgliedCollection As Global.galvolin.tvp.T_Ref_RolleCollection

    ''' <summary>
    ''' DispId -4 marks this as the enumerator for COM clients, which lets them iterate the members
    ''' with For Each.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(-4)> _
          Public Function GetEnumerator() As System.Collections.IEnumerator
        Return Me.Daten_MitgliedCollection.GetEnumerator()
    End Function

    Public Function Add(ByVal obj As T_Ref_Rolle) As T_Ref_Rolle
        Return Me.Daten_MitgliedCollection.Add(obj)
    End Function

    <System.Xml.Serialization.XmlIgnore()> _
      Default Public ReadOnly Property Item(ByVal index As Integer) As T_Ref_Rolle
        Get
            Return Me.Daten_MitgliedCollection(index)
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
           Public ReadOnly Property Count() As Integer
        Get
            Return Me.Daten_MitgliedCollection.Count()
        End Get
    End Property

    Public Sub Clear()
        Me.Daten_MitgliedCollection.Clear()
    End Sub

    ''' <summary>
    ''' Looks the element up by index first so it can still be returned after it is removed from the
    ''' collection by reference.
    ''' </summary>
    Public Function Remove(ByVal index As Integer) As T_Ref_Rolle
        Dim obj As T_Ref_Rolle = Me.Daten_MitgliedCollection(index)
        Remove = obj
        Me.Daten_MitgliedCollection.Remove(obj)
    End Function

    ''' <summary>
    ''' CType throws InvalidCastException when obj is not a T_Ref_Rolle.
    ''' </summary>
    Public Sub Remove(ByVal obj As Object)
        Me.Daten_MitgliedCollection.Remove(CType(obj, T_Ref_Rolle))
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Created on first access, so every forwarding member above can work on it without a null
    ''' check.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
      Public Property Daten_MitgliedCollection() As T_Ref_RolleCollection
        Get
            If Me.__Daten_MitgliedCollection Is Nothing Then
                Me.__Daten_MitgliedCollection = New T_Ref_RolleCollection
            End If
            Return __Daten_MitgliedCollection
        End Get
        Set(ByVal value As T_Ref_RolleCollection)
            __Daten_MitgliedCollection = value
        End Set
    End Property

    ''' <summary>
    ''' With an empty collection the parameterless Add supplies one element, which is then made
    ''' compliant, so at least one Daten_Mitglied is written; otherwise each existing element is
    ''' processed in place.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        If Me.Daten_MitgliedCollection.Count = 0 Then
            Me.Daten_MitgliedCollection.Add.MakeSchemaCompliant()
        Else
            For Each obj As T_Ref_Rolle In Me.Daten_MitgliedCollection
                obj.MakeSchemaCompliant()
            Next
        End If
    End Sub

End Class
''' <summary>
''' Holds one T_Geldbetrag amount, created on first read, and three String values that are written
''' only when they are not Nothing.
''' </summary>
<Serializable()> _
<System.Runtime.InteropServices.Guid("C7F947F4-A15B-4111-BA5E-02C1EBCADBDA")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Genossenschaft")> _
<System.Xml.Serialization.XmlType(TypeName:="Genossenschaft", Namespace:="http://www.xjustiz.de")> _
Public Class Genossenschaft
    Implements _Genossenschaft

    Public Sub New()
    End Sub

    Public Sub MakeSchemaCompliant()

    End Sub

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Haftsumme_je_Geschaeftsanteil() As T_Geldbetrag Implements _Genossenschaft.Haftsumme_je_Geschaeftsanteil
        Get
            If (Me.__Haftsumme_je_Geschaeftsanteil Is Nothing) Then
                Me.__Haftsumme_je_Geschaeftsanteil = New T_Geldbetrag()
            End If
            Return Me.__Haftsumme_je_Geschaeftsanteil
        End Get
        Set(ByVal value As T_Geldbetrag)
            Me.__Haftsumme_je_Geschaeftsanteil = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(ElementName:="Haftsumme_je_Geschaeftsanteil", IsNullable:=False, Type:=GetType(T_Geldbetrag), Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), _
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Haftsumme_je_Geschaeftsanteil As Global.galvolin.tvp.T_Geldbetrag

    ''' <summary>
    ''' Stored as plain text with no numeric check; Nothing leaves the element out.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Hoechstzahl_der_Geschaeftsanteile_je_Genosse() As String Implements _Genossenschaft.Hoechstzahl_der_Geschaeftsanteile_je_Genosse
        Get
            Return Me.__Hoechstzahl_der_Geschaeftsanteile_je_Genosse
        End Get
        Set(ByVal value As String)
            Me.__Hoechstzahl_der_Geschaeftsanteile_je_Genosse = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(ElementName:="Hoechstzahl_der_Geschaeftsanteile_je_Genosse", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Hoechstzahl_der_Geschaeftsanteile_je_Genosse As String

    <System.Xml.Serialization.XmlIgnore()> _
           Public Property Nachschusspflicht() As String Implements _Genossenschaft.Nachschusspflicht
        Get
            Return Me.__Nachschusspflicht
        End Get
        Set(ByVal value As String)
            Me.__Nachschusspflicht = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(ElementName:="Nachschusspflicht", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Nachschusspflicht As String

    <System.Xml.Serialization.XmlIgnore()> _
      Public Property Dauer_der_Genossenschaft() As String Implements _Genossenschaft.Dauer_der_Genossenschaft
        Get
            Return Me.__Dauer_der_Genossenschaft
        End Get
        Set(ByVal value As String)
            Me.__Dauer_der_Genossenschaft = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(ElementName:="Dauer_der_Genossenschaft", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Dauer_der_Genossenschaft As String

End Class
''' <summary>
''' Refers to a document by ID and carries a reference date that is serialized only once it has been
''' set.
''' </summary>
<System.Serializable()> _
<System.Runtime.InteropServices.Guid("6B2D1C05-AB75-4b03-A2B6-1286142A1616")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Dokumentangaben")> _
    <System.Xml.Serialization.XmlType(TypeName:="Dokumentangaben", Namespace:="http://www.xjustiz.de")> _
    Public Class Dokumentangaben

    Implements _Dokumentangaben


    Public Sub MakeSchemaCompliant()

    End Sub

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Ref_Dokument_ID() As String Implements _Dokumentangaben.Ref_Dokument_ID
        Get
            Return Me.__Ref_Dokument_ID
        End Get
        Set(ByVal value As String)
            Me.__Ref_Dokument_ID = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElement(ElementName:="Ref_Dokument_ID", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"),
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Ref_Dokument_ID As String


    ''' <summary>
    ''' Setting the date also marks it as specified, so the element is written from then on.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Stichtag() As Date Implements _Dokumentangaben.Stichtag
        Get
            Return Me.__Stichtag
        End Get
        Set(ByVal value As Date)
            Me.__Stichtag = value
            Me.__StichtagSpecified = True
        End Set
    End Property
    ''' <summary>
    ''' DataType date writes only the calendar date and drops the time of day.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Stichtag", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"),
        System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Stichtag As Date
    ''' <summary>
    ''' XmlSerializer treats a member named like the field plus Specified as the switch for writing
    ''' __Stichtag; it is set to True only by the two date setters.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)>
    Public __StichtagSpecified As Boolean


    ''' <summary>
    ''' Converts between the stored local time and UTC. Example: at UTC+1, setting 23:30 UTC stores
    ''' 00:30 local time, so the following calendar day is serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property StichtagUtc() As Date
        Get
            Return Me.__Stichtag.ToUniversalTime()
        End Get
        Set(ByVal value As Date)
            Me.__Stichtag = value.ToLocalTime()
            Me.__StichtagSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Writes Now into the field directly rather than through the setter, so __StichtagSpecified
    ''' stays False and a new object emits no Stichtag; Ref_Dokument_ID starts empty rather than
    ''' Nothing, so its element is written.
    ''' </summary>
    Public Sub New()
        Me.__Stichtag = DateTime.Now
        Me.Ref_Dokument_ID = String.Empty
    End Sub

End Class
