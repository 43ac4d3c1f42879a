''' <summary>
''' Zweigliedriger Identifizierer eines ZV-Beteiligten
''' </summary>
''' <remarks>
''' Folgende Beteiligtenarten gibt es 
''' <list type="bullet">
''' <item>Auftraggeber</item>
''' <item>Gegner</item>
''' <item>Schuldner (beliebig viele)</item>
''' <item>Drittschuldner (beliebig viele)</item>
''' <item>Buchhalterische Akteure, insbesondere Kostenkonten (Kfad 7/xxx)</item>
''' </list>
''' Die Adressnummer (Ex-Kreditorennummer) ist LongInt, die Beteiligtenart
''' spannt eine Zwischenebene auf, da eine Adressnummer in einem
''' ZV-Fall unterschiedliche Rollen einnehmen kann, zum Beispiel Auftraggeber und Schuldner zugleich
''' (Auftraggeber gegen Auftraggeber)
''' </remarks>
Public Class ClsFokoBeteiligter
  Implements ICloneable

  ''' <summary>
  ''' Rolle des Beteiligten im ZV-Fall
  ''' </summary>
  Public Property FokoBeteiligtenart As selvolio.zv.Core.FokoBeteiligtenart

  ''' <summary>
  ''' Adressnummer (auch Kreditorennummer)
  ''' </summary>
  Public Property Adressnummer As Int32

  ''' <summary>
  ''' Part of the identity: Equals and GetHashCode include it. Same address and role with a
  ''' different flag count as different participants.
  ''' </summary>
  Public Property NnFlag As Boolean
  Public Sub New()

  End Sub

  Public Overrides Function ToString() As String
    Return String.Format("[{0}] {1}", Adressnummer, FokoBeteiligtenart)
  End Function


  ''' <summary>
  ''' Übernimmt die Werte eines anderen Beteiligten
  ''' </summary>
  Public Sub Assign(ByVal source As ClsFokoBeteiligter)
    ' Must copy every field Equals compares, or a clone would not equal its source.
    Me.FokoBeteiligtenart = source.FokoBeteiligtenart
    Me.Adressnummer = source.Adressnummer
    Me.NnFlag = source.NnFlag

  End Sub

  Public Function Clone() As Object Implements ICloneable.Clone
    Dim clo = New ClsFokoBeteiligter
    clo.Assign(Me)
    Return clo
  End Function

  ''' <summary>
  ''' Value equality over mutable properties. Changing one while the object is a key in a
  ''' Dictionary or HashSet leaves it unfindable.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If ReferenceEquals(Me, obj) Then Return True
    If obj Is Nothing Then Return False
    Dim other = TryCast(obj, ClsFokoBeteiligter)
    If other Is Nothing Then Return False

    Return Me.Adressnummer = other.Adressnummer AndAlso
                 Me.FokoBeteiligtenart = other.FokoBeteiligtenart AndAlso
                 Me.NnFlag = other.NnFlag

  End Function

  ''' <summary>
  ''' Equal objects get equal hashes. XOR can still collide: with the same role, address 5 without
  ''' the flag and address 4 with it both give 5, since Boolean hashes as 1 or 0. Equals then
  ''' decides.
  ''' </summary>
  Public Overrides Function GetHashCode() As Integer
    Dim x = Adressnummer.GetHashCode
    Dim y = FokoBeteiligtenart.GetHashCode
    Dim z = NnFlag.GetHashCode
    Return x Xor y Xor z
  End Function


End Class
