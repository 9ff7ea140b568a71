' Base for all report elements here: GARTAROAttribute stores a parameter id in each attribute's
' Tag, and evaluation walks the element's attributes, handing each one to CheckHelper with the
' generator. It also offers a case-insensitive search over the document's field list.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports Morpher

<AttributeUsage(AttributeTargets.Field)> _
Public Class GARTAROAttribute
    Inherits ElementAttribute
    Public Sub New(ByVal Id As Long, ByVal name As String, ByVal ivalue As String)
        MyBase.New(name, ivalue)
        ' Fields declared with id 0 get their real id from the owning element's constructor
        ' instead.
        Me.Tag = Id
    End Sub
End Class

Public MustInherit Class GARTAROElement
    Inherits Element
    Friend _documentFields As ArrayList
    ''' <summary>The engine of the document that scanned this element (set with _documentFields).</summary>
    Friend _engine As String
    Public Overridable ReadOnly Property ParamIdentities() As Long()
        Get
            ' Nothing means the element reports no parameter ids; subclasses that own ids override
            ' this.
            Return Nothing
        End Get
    End Property

    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub
    Friend Shared Sub [Eval](ByVal e As GARTAROElement, ByVal context As Object)
        ' Any other context type makes evaluation a no-op, leaving every attribute unevaluated.
        If TypeOf context Is BaseGenerator Then
            Dim gen As BaseGenerator = CType(context, BaseGenerator)

            For Each attr As ReportLib.Attribute In e.GetAttributes()
                GALRIRIX.GARTARO.Reports.CheckHelper.[Eval](attr, gen)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Case-insensitive substring match against the _documentFields strings; returns False when _documentFields is
    ''' Nothing.
    ''' </summary>
    Protected Function Contains(ByVal str As String) As Boolean

        If Me._documentFields Is Nothing Then
            Return False
        End If
        For Each s As String In Me._documentFields
            ' ToUpper uses the current culture, so matching follows that culture's case rules.
            If s.ToUpper.IndexOf(str.ToUpper) >= 0 Then
                Return True
            End If
        Next

        Return False

    End Function
    Protected Overrides Sub _Eval(ByVal context As Object)
        [Eval](Me, context)
    End Sub

End Class
