' Builds the control tree of the MRD quick-view page on top of its code-behind base class. The
' constructor fills the shared string resource and file-dependency list once per AppDomain.
' FrameworkInitialize then points the page at that resource, builds the tree and registers the
' dependencies. The tree sets the master page and fills two placeholders: Masterhead gets static
' markup cut from the string resource, and DoctorContentPlaceHolder gets an UpdateProgress
' followed by an UpdatePanel. Each template method is wrapped in a CompiledTemplateBuilder, so its
' controls are created only when that placeholder or template is instantiated.
Imports System.Web.UI

Namespace ASP
    Public Class mrd_mrdquickview_aspx
        Inherits Global.MRD_MRDQuickView

        ''' <summary>
        ''' Shared by every instance of the page, so the resource read and dependency list are built
        ''' by the first constructor call and reused afterwards.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/MRD/MRDQuickView.aspx"
            ' The flag is set only after both shared fields are assigned, so later instances find
            ' them filled.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' Dim dependencies(7) declares indices 0 through 7, eight slots, matching the
                ' eight paths assigned below.
                Dim dependencies(7) As String
                dependencies(0) = "~/MRD/MRDQuickView.aspx"
                dependencies(1) = "~/MRD/MRDMaster.master"
                dependencies(2) = "~/MRD/MRDMaster.master.vb"
                dependencies(3) = "~/UIComponents/Alerts.ascx"
                dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
                dependencies(5) = "~/UIComponents/ToolBar.ascx"
                dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
                dependencies(7) = "~/MRD/MRDQuickView.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False stops ASP.NET from binding Page_* methods to lifecycle events by name,
        ''' so handlers must be attached explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            ' Static markup is read from the string resource at offset 0 for 1716 characters; the
            ' next literal starts at 1716, so the ranges must stay contiguous.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 1716, True))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            ' This text is the progress template's content and is shown only while an asynchronous
            ' postback from the page is pending.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class=""divNormalMessage"">" & vbCrLf & "                Processing.. Please Wait...</div>" & vbCrLf & "        "))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControldivLoadMessage() As UpdateProgress
            ' The page's divLoadMessage field is assigned before any other setup so the
            ' code-behind can reach this control; __BuildControl__control2 runs only when the
            ' progress template is instantiated.
            Dim progress As New UpdateProgress()
            divLoadMessage = progress
            progress.TemplateControl = Me
            progress.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control2))
            progress.ID = "divLoadMessage"
            Return progress
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControl__control3(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            ' 1716 + 1154 = 2870 is where this second block ends.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1716, 1154, True))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel1() As UpdatePanel
            ' UpdatePanel1 is stored on the page before it is returned; its content, the second
            ' resource block, is built only when the panel instantiates ContentTemplate.
            Dim panel As New UpdatePanel()
            UpdatePanel1 = panel
            panel.TemplateControl = Me
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control3))
            panel.ID = "UpdatePanel1"
            Return panel
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent2(ByVal __ctrl As Control)
            Dim progress As UpdateProgress
            Dim panel As UpdatePanel
            Dim parser As IParserAccessor = __ctrl
            ' The order of AddParsedSubObject calls is the render order: whitespace, progress
            ' indicator, whitespace, panel, trailing newline.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            progress = __BuildControldivLoadMessage()
            parser.AddParsedSubObject(progress)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            panel = __BuildControlUpdatePanel1()
            parser.AddParsedSubObject(panel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As mrd_mrdquickview_aspx)
            __ctrl.Title = ""
            ' MasterPageFile must be set here, during FrameworkInitialize, because ASP.NET rejects
            ' a master page change after PreInit.
            __ctrl.MasterPageFile = "~/MRD/MRDMaster.master"
            InitializeCulture()
            ' Each key must equal a ContentPlaceHolder ID in MRDMaster.master, or the content has
            ' no place to go.
            AddContentTemplate("Masterhead", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent1)))
            AddContentTemplate("DoctorContentPlaceHolder", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent2)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' SetStringResourcePointer must run before __BuildControlTree because
            ' CreateResourceBasedLiteralControl reads its offset and length ranges from this
            ' resource.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation, so form, query-string and cookie values are checked
            ' when the page reads them.
            Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1574502282
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
