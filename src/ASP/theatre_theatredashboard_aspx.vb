' Builds the theatre dashboard page's control tree on top of Theatre_TheatreDashboard, with
' TheatreMaster.master as its master page. The first constructor call stores the string resource
' and the wrapped dependency list in shared fields, and every later instance reuses them.
' FrameworkInitialize points the page at that resource and then builds the tree. The "head"
' content renders static markup around the session's HoCode value. ContentPlaceHolder1 holds a
' progress message and an UpdatePanel containing the dashboard div, hidden page inputs and hidden
' Next/Prev buttons. Each builder stores its control in the inherited field of the same name
' before returning it, so the base class code can reach it.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
Public Class theatre_theatredashboard_aspx
    Inherits Global.Theatre_TheatreDashboard

    ''' <summary>
    ''' Set once the shared resource and dependency fields are filled, so only the first
    ''' construction in the application domain does that work.
    ''' </summary>
    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/Theatre/TheatreDashboard.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            ' A VB upper bound of 7 gives eight slots, indices 0 to 7, and every slot is filled
            ' below.
            Dim dependencies(7) As String
            dependencies(0) = "~/Theatre/TheatreDashboard.aspx"
            dependencies(1) = "~/Theatre/TheatreMaster.master"
            dependencies(2) = "~/Theatre/TheatreMaster.master.vb"
            dependencies(3) = "~/UIComponents/Alerts.ascx"
            dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
            dependencies(5) = "~/UIComponents/ToolBar.ascx"
            dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
            dependencies(7) = "~/Theatre/TheatreDashboard.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    ''' <summary>
    ''' Returning False stops ASP.NET from wiring handlers by method name, so page events in the
    ''' base class run only if they are attached explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlContent1(ByVal __ctrl As Control)
        ' The head content has no child controls; it is written directly by __RenderContent1 at
        ' render time.
        __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent1))
    End Sub

    Private Sub __RenderContent1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        ' Writes 913 resource bytes from offset 0, then the session value, then 12667 bytes from
        ' offset 913, ending at offset 13580 where the UpdatePanel's trailing literal begins.
        Me.WriteUTF8ResourceString(__w, 0, 913, True)
        ' The session value is written as it is; if the key is absent, Nothing is passed and
        ' nothing is written between the two markup pieces.
        __w.Write(Session("HoCode"))
        Me.WriteUTF8ResourceString(__w, 913, 12667, True)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control2(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class=""divNormalMessage"">" & vbCrLf & "                Processing.. Please Wait...</div>" & vbCrLf & "        "))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivLoadMessage() As UpdateProgress
        Dim ctrl As New UpdateProgress()
        ' The inherited field is assigned before the control is configured, so it refers to this
        ' exact instance.
        divLoadMessage = ctrl
        ctrl.TemplateControl = Me
        ' The progress template is built only when the UpdateProgress instantiates it, producing
        ' the "Processing.. Please Wait..." div.
        ctrl.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control2))
        ctrl.ID = "divLoadMessage"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivDash() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        divDash = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "divDash"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "background-position: bottom; width: 100%; height: 500px;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhidCurpage() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidCurpage = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidCurpage"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtnNext() As HtmlInputButton
        Dim ctrl As New HtmlInputButton()
        btnNext = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        ctrl.Value = "Next"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
        ctrl.ID = "btnNext"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtnPrev() As HtmlInputButton
        Dim ctrl As New HtmlInputButton()
        btnPrev = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        ctrl.Value = "Prev"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
        ctrl.ID = "btnPrev"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivButtons() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        divButtons = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "DivButtonClass")
        ctrl.ID = "divButtons"
        ' The button bar starts hidden through inline style, so something must change display
        ' before Next or Prev can be seen.
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Dim nextButton, prevButton As HtmlInputButton
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
        ' Next is added before Prev, so Next renders first.
        nextButton = __BuildControlbtnNext()
        parser.AddParsedSubObject(nextButton)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
        prevButton = __BuildControlbtnPrev()
        parser.AddParsedSubObject(prevButton)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control3(ByVal __ctrl As Control)
        Dim dash As HtmlGenericControl
        Dim curPage As HtmlInputHidden
        Dim buttons As HtmlGenericControl
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        dash = __BuildControldivDash()
        parser.AddParsedSubObject(dash)
        ' hidLastCount is plain markup rather than a server control, so no field exists for it and
        ' its starting value is -1.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <input type=""hidden"" id=""hidLastCount"" value=""-1"" />" & vbCrLf & "            "))
        curPage = __BuildControlhidCurpage()
        parser.AddParsedSubObject(curPage)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        buttons = __BuildControldivButtons()
        parser.AddParsedSubObject(buttons)
        ' Appends 516 resource bytes starting at offset 13580, immediately after the range the
        ' head content uses.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(13580, 516, True))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlUpdatePanel1() As UpdatePanel
        Dim ctrl As New UpdatePanel()
        UpdatePanel1 = ctrl
        ctrl.TemplateControl = Me
        ' Everything inside the panel comes from __BuildControl__control3, so partial postbacks
        ' refresh the dashboard div, the hidden inputs and the buttons together.
        ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control3))
        ctrl.ID = "UpdatePanel1"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlContent2(ByVal __ctrl As Control)
        Dim loadMessage As UpdateProgress
        Dim panel As UpdatePanel
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        loadMessage = __BuildControldivLoadMessage()
        parser.AddParsedSubObject(loadMessage)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        panel = __BuildControlUpdatePanel1()
        parser.AddParsedSubObject(panel)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As theatre_theatredashboard_aspx)
        __ctrl.Title = ""
        __ctrl.MasterPageFile = "~/Theatre/TheatreMaster.master"
        ' Culture is set before the content templates are registered.
        InitializeCulture()
        ' The names "head" and "ContentPlaceHolder1" must match ContentPlaceHolder IDs in the
        ' master page, or ASP.NET throws when it applies the master.
        AddContentTemplate("head", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent1)))
        AddContentTemplate("ContentPlaceHolder1", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent2)))
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        parser.AddParsedSubObject(New LiteralControl(vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        ' The resource pointer must be set before the tree is built, because the resource-based
        ' literal and the head rendering both read from it.
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        ' Once the tree exists, request form, query string and cookie values are checked against
        ' ASP.NET's request validation when they are read.
        Me.Request.ValidateInput()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 693627670
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
