Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class emr_tprchart_aspx
    Inherits Global.EMR_TPRChart
    Implements System.Web.SessionState.IRequiresSessionState

    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/EMR/TPRChart.aspx"
        If Not emr_tprchart_aspx.__initialized Then
            emr_tprchart_aspx.__stringResource = Me.ReadStringResource()
            Dim dependencies(1) As String
            dependencies(0) = "~/EMR/TPRChart.aspx"
            dependencies(1) = "~/EMR/TPRChart.aspx.vb"
            emr_tprchart_aspx.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            emr_tprchart_aspx.__initialized = True
        End If
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlMeta
        Dim ctrl As New HtmlMeta()
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("http-equiv", "Content-Type")
        ctrl.Content = "text/html; charset=utf-8"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control4() As HtmlTitle
        Dim ctrl As New HtmlTitle()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl("TPR Chart"))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "../css/EMRStyle.css"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "../css/EMRPatientRecord.css"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control8() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "../CSS/jquery.datetimepicker.css"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As HtmlHead
        Dim ctrl As New HtmlHead("head")
        Dim meta As HtmlMeta = Me.__BuildControl__control3()
        Dim title As HtmlTitle
        Dim link1, link2, link3, link4 As HtmlLink
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(meta)
        title = Me.__BuildControl__control4()
        parser.AddParsedSubObject(title)
        link1 = Me.__BuildControl__control5()
        parser.AddParsedSubObject(link1)
        link2 = Me.__BuildControl__control6()
        parser.AddParsedSubObject(link2)
        link3 = Me.__BuildControl__control7()
        parser.AddParsedSubObject(link3)
        link4 = Me.__BuildControl__control8()
        parser.AddParsedSubObject(link4)
        ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__Render__control2))
        Return ctrl
    End Function

    Private Sub __Render__control2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        parameterContainer.Controls(0).RenderControl(__w)
        parameterContainer.Controls(1).RenderControl(__w)
        parameterContainer.Controls(2).RenderControl(__w)
        parameterContainer.Controls(3).RenderControl(__w)
        parameterContainer.Controls(4).RenderControl(__w)
        Me.WriteUTF8ResourceString(__w, 0, 710, True)
        parameterContainer.Controls(5).RenderControl(__w)
        Me.WriteUTF8ResourceString(__w, 710, 3864, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("CallFrom")))
        __w.Write("' == ""PNOTES"") {" & vbCrLf & "                $(""#DivTPRTitle"").html('")
        __w.Write(HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(Me.Request("Title"))))
        __w.Write("');" & vbCrLf & "                $('#DivMeld').show();" & vbCrLf & "                $('#DivMeldNA').show();" & vbCrLf & "            }" & vbCrLf & "            if ('")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("CallFrom")))
        Me.WriteUTF8ResourceString(__w, 4574, 471, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("CallFrom")))
        Me.WriteUTF8ResourceString(__w, 5045, 1913, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("Graph")))
        Me.WriteUTF8ResourceString(__w, 6958, 1028, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("IpNo")))
        __w.Write("';" & vbCrLf & "            paramData.FromDate = $(""#TxtFromDate"").val();" & vbCrLf & "            paramData.ToDate = $(""#TxttoDate"").val();" & vbCrLf & "            paramData.CallFrom = '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Me.Request("CallFrom")))
        Me.WriteUTF8ResourceString(__w, 7986, 1426, True)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivDetails() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.divDetails = ctrl
        ctrl.ID = "divDetails"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhdnChanged() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnChanged = ctrl
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnChanged"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivChart() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.divChart = ctrl
        ctrl.ID = "divChart"
        Dim hidden As HtmlInputHidden
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        hidden = Me.__BuildControlhdnChanged()
        parser.AddParsedSubObject(hidden)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivAlert() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.divAlert = ctrl
        ctrl.ID = "divAlert"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "position: absolute; top: 50px; left: 75%;" & vbCrLf & "            width: 24%; height: 290px;overflow:auto;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllblMeld() As Label
        Dim ctrl As New Label()
        Me.lblMeld = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lblMeld"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("class", "MeldScore")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlDivMeld() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.DivMeld = ctrl
        ctrl.ID = "DivMeld"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "position: absolute; left: 75%; width: 21%;" & vbCrLf & "            overflow-y: auto; height: 99px; top: 340px; margin-left: 10px; display: none;cursor:pointer;")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("title", "((0.957 x loge(creatinine))+(0.378 x loge(Bilirubin)) + (1.120 x loge(INR))+0.643 ) * 10")
        Dim label As Label
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <label class=""SubText"" style=""background-color:rgb(121, 145, 160);"">" & vbCrLf & "                MELD Score" & vbCrLf & "            </label>" & vbCrLf & "            "))
        label = Me.__BuildControllblMeld()
        parser.AddParsedSubObject(label)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControllblMeldNA() As Label
        Dim ctrl As New Label()
        Me.lblMeldNA = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "lblMeldNA"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("class", "MeldScore")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlDivMeldNA() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.DivMeldNA = ctrl
        ctrl.ID = "DivMeldNA"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "position: absolute; left: 75%; width: 21%;" & vbCrLf & "            overflow-y: auto; height: 160px; top: 364px; margin-left: 10px; display: none;cursor:pointer;")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("title", "MELD Score + 1.32 x (137-Sodium)-[0.033 x MELD Score x (137-Sodium)]")
        Dim label As Label
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <label class=""SubText"" style=""background-color:rgb(121, 145, 160);"">" & vbCrLf & "                MELD with Sodium(NA)" & vbCrLf & "            </label>" & vbCrLf & "            "))
        label = Me.__BuildControllblMeldNA()
        parser.AddParsedSubObject(label)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            " & vbCrLf & "        "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlDivMELDDet() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.DivMELDDet = ctrl
        ctrl.ID = "DivMELDDet"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "position: absolute; left: 74%; width: 24%;" & vbCrLf & "            overflow-y: auto; height: 150px; top: 390px; margin-left: 10px; display: none;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlhdnMeld() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnMeld = ctrl
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnMeld"
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlTxtFromDate() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        Me.TxtFromDate = ctrl
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "TxtFromDate"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "width: 80px")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlTxttoDate() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        Me.TxttoDate = ctrl
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "TxttoDate"
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("style", "width: 80px")
        DirectCast(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlform1() As HtmlForm
        Dim ctrl As New HtmlForm()
        Me.form1 = ctrl
        ctrl.ID = "form1"
        Dim details, chart, alert, meld, meldNA, meldDet As HtmlGenericControl
        Dim hidden As HtmlInputHidden
        Dim fromDate, toDate As HtmlInputText
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""DivTPRTitle"" class=""TitleDisplay"">" & vbCrLf & "        TPR Chart" & vbCrLf & "    </div>" & vbCrLf & "    "))
        details = Me.__BuildControldivDetails()
        parser.AddParsedSubObject(details)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""divTprChart"">" & vbCrLf & "        "))
        chart = Me.__BuildControldivChart()
        parser.AddParsedSubObject(chart)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        alert = Me.__BuildControldivAlert()
        parser.AddParsedSubObject(alert)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        meld = Me.__BuildControlDivMeld()
        parser.AddParsedSubObject(meld)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        meldNA = Me.__BuildControlDivMeldNA()
        parser.AddParsedSubObject(meldNA)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        meldDet = Me.__BuildControlDivMELDDet()
        parser.AddParsedSubObject(meldDet)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(9412, 2260, True))
        hidden = Me.__BuildControlhdnMeld()
        parser.AddParsedSubObject(hidden)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <table id=""TblTpr"" style=""display: none;"">" & vbCrLf & "                <tr style=""height: 40px"">" & vbCrLf & "                    <td>" & vbCrLf & "                        From Date" & vbCrLf & "                    </td>" & vbCrLf & "                    <td>" & vbCrLf & "                        "))
        fromDate = Me.__BuildControlTxtFromDate()
        parser.AddParsedSubObject(fromDate)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </td>" & vbCrLf & "                    <td>" & vbCrLf & "                        To Date" & vbCrLf & "                    </td>" & vbCrLf & "                    <td>" & vbCrLf & "                        "))
        toDate = Me.__BuildControlTxttoDate()
        parser.AddParsedSubObject(toDate)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(11672, 308, True))
        Return ctrl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As emr_tprchart_aspx)
        Me.InitializeCulture()
        Dim head As HtmlHead
        Dim form As HtmlForm
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        head = Me.__BuildControl__control2()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        form = Me.__BuildControlform1()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(emr_tprchart_aspx.__stringResource, 0)
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(emr_tprchart_aspx.__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -927283337
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace

Namespace __ASP
Friend Class FastObjectFactory_app_web_tprchart_aspx_24f97c27

    Private Sub New()
    End Sub

    Public Shared Function Create_ASP_emr_tprchart_aspx() As Object
        Return New Global.ASP.emr_tprchart_aspx()
    End Function
End Class
End Namespace
