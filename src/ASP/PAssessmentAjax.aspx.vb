' Builds a fixed page for the path ~/PAssessment/PAssessmentAjax.aspx, and takes its behaviour
' from the inherited base class. FrameworkInitialize calls BuildControlTree, which adds a doctype
' and html literal, a head holding an empty title, body markup, and a server form "form1" wrapping
' an empty div, in that order. Two shared fields let the first instance build the file dependency
' list that every later instance reuses.
Imports System.Web.UI

Namespace ASP
    Public Class passessment_passessmentajax_aspx
        Inherits Global.PAssessment_PAssessmentAjax

        ''' <summary>
        ''' Set after the first constructor builds the dependency list, so later instances skip that
        ''' work.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Wrapped dependencies on the .aspx and its .vb file, attached to each instance in
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/PAssessment/PAssessmentAjax.aspx"
            If Not __initialized Then
                Dim dependencies(1) As String
                dependencies(0) = "~/PAssessment/PAssessmentAjax.aspx"
                dependencies(1) = "~/PAssessment/PAssessmentAjax.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' False means handlers such as Page_Load are not wired up by name, so events must be
        ''' attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildTitleControl() As System.Web.UI.HtmlControls.HtmlTitle
            Return New System.Web.UI.HtmlControls.HtmlTitle()
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildHeadControl() As System.Web.UI.HtmlControls.HtmlHead
            Dim head As New System.Web.UI.HtmlControls.HtmlHead("head")
            Dim parser As IParserAccessor = head
            ' The title becomes the head's only child.
            parser.AddParsedSubObject(BuildTitleControl())
            Return head
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildFormControl() As System.Web.UI.HtmlControls.HtmlForm
            Dim form As New System.Web.UI.HtmlControls.HtmlForm()
            ' Fills the inherited form1 field so the base class can reach this form.
            Me.form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div>" & vbCrLf & "  " & vbCrLf & "    </div>" & vbCrLf & "    "))
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub BuildControlTree(ByVal page As passessment_passessmentajax_aspx)
            ' Culture is set before any controls are created.
            Me.InitializeCulture()
            ' The order of the AddParsedSubObject calls below is the render order, so moving one
            ' reorders the output markup.
            Dim parser As IParserAccessor = page
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildHeadControl())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildFormControl())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation, so suspicious input raises an error when the request
            ' collections are read.
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1616687229
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
