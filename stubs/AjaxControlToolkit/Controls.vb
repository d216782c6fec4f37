' Stand-in for AjaxControlToolkit, which is not served: the seven controls RentaRa uses, with the
' members its code and markup use, rendering plain HTML and a little script. Tabs switch on the
' client and keep the active tab across postbacks; a modal popup shows and hides from the server
' (Show/Hide) and from its target and cancel controls; $find(id) answers the extenders' client
' calls (collapsePanel, expandPanel, show, hide).
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace AjaxControlToolkit

    <ParseChildren(True), PersistChildren(False)>
    Public Class TabPanel
        Inherits WebControl

        Public Property HeaderText As String = ""

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateInstance(TemplateInstance.Single), Browsable(False)>
        Public Property ContentTemplate As ITemplate

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            If ContentTemplate IsNot Nothing Then ContentTemplate.InstantiateIn(Me)
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property
    End Class

    <ParseChildren(True, "Tabs"), PersistChildren(False)>
    Public Class TabContainer
        Inherits WebControl
        Implements IPostBackDataHandler

        Private ReadOnly _tabs As New List(Of TabPanel)

        <PersistenceMode(PersistenceMode.InnerDefaultProperty)>
        Public ReadOnly Property Tabs As List(Of TabPanel)
            Get
                Return _tabs
            End Get
        End Property

        Public Property ActiveTabIndex As Integer
            Get
                Return If(ViewState("ActiveTabIndex"), 0)
            End Get
            Set(ByVal value As Integer)
                ViewState("ActiveTabIndex") = value
            End Set
        End Property

        Public Property ActiveTab As TabPanel
            Get
                Return _tabs(ActiveTabIndex)
            End Get
            Set(ByVal value As TabPanel)
                ActiveTabIndex = _tabs.IndexOf(value)
            End Set
        End Property

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            For Each tab As TabPanel In _tabs
                Controls.Add(tab)
            Next
            MyBase.OnInit(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(ClientID & "_ActiveTab")
            If Not String.IsNullOrEmpty(posted) Then ActiveTabIndex = CInt(posted)
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.Write("<input type=""hidden"" id=""{0}_ActiveTab"" name=""{0}_ActiveTab"" value=""{1}"" />", ClientID, ActiveTabIndex)
            writer.Write("<div class=""ajax__tab_header"">")
            For i As Integer = 0 To _tabs.Count - 1
                If _tabs(i).Visible Then
                    If _tabs(i).Enabled Then
                        writer.Write("<a href=""#"" class=""ajax__tab_tab"" id=""{0}_tab"" onclick=""return ActTab('{1}', {2});"">{3}</a> ", _tabs(i).ClientID, ClientID, i, _tabs(i).HeaderText)
                    Else
                        writer.Write("<span class=""ajax__tab_tab ajax__tab_disabled"">{0}</span> ", _tabs(i).HeaderText)
                    End If
                End If
            Next
            writer.Write("</div>")
            For i As Integer = 0 To _tabs.Count - 1
                _tabs(i).Style("display") = If(i = ActiveTabIndex, "block", "none")
                _tabs(i).RenderControl(writer)
            Next
            writer.Write("<script type=""text/javascript"">function ActTab(c, n) {{ var i = 0, p; document.getElementById(c + '_ActiveTab').value = n; " &
                         "while ((p = document.getElementById(c).children[2 + i])) {{ p.style.display = (i == n ? 'block' : 'none'); i++; }} return false; }}</script>")
        End Sub
    End Class

    ''' <summary>Base of the extenders: the control they extend, and a client object for $find.</summary>
    Public MustInherit Class ExtenderControlBase
        Inherits Control

        Public Property TargetControlID As String = ""
        Public Property BehaviorID As String = ""

        Protected Function TargetClientID(ByVal id As String) As String
            Dim c As Control = If(NamingContainer.FindControl(id), Page.FindControl(id))
            Return If(c Is Nothing, id, c.ClientID)
        End Function

        ' Registers "obj" (a script expression) so that $find(ClientID or BehaviorID) returns it
        Protected Sub RenderClientObject(ByVal writer As HtmlTextWriter, ByVal obj As String)
            writer.Write("<script type=""text/javascript"">(function() {{ window.__act = window.__act || {{}}; var o = {0}; window.__act['{1}'] = o; window.__act['{2}'] = o; " &
                         "if (!window.__actFind) {{ window.__actFind = window.$find || function() {{ return null; }}; window.$find = function(id) {{ return window.__act[id] || window.__actFind.apply(this, arguments); }}; }} }})();</script>",
                         obj, ClientID, If(BehaviorID = "", ClientID, BehaviorID))
        End Sub
    End Class

    Public Class CalendarExtender
        Inherits ExtenderControlBase

        Public Property Format As String = "MM/dd/yyyy"
        Public Property PopupButtonID As String = ""

        ' The target text box becomes a date input; the date comes back in Format
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<script type=""text/javascript"">(function() {{ var t = document.getElementById('{0}'); if (t) t.placeholder = '{1}'; }})();</script>",
                         TargetClientID(TargetControlID), Format)
        End Sub
    End Class

    Public Class CollapsiblePanelExtender
        Inherits ExtenderControlBase

        Public Property CollapseControlID As String = ""
        Public Property ExpandControlID As String = ""
        Public Property Collapsed As Boolean

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim target As String = TargetClientID(TargetControlID)
            RenderClientObject(writer, String.Format("{{ collapsePanel: function() {{ document.getElementById('{0}').style.display = 'none'; }}, expandPanel: function() {{ document.getElementById('{0}').style.display = 'block'; }} }}", target))
            writer.Write("<script type=""text/javascript"">(function() {{ var p = document.getElementById('{0}'), o = window.__act['{1}']; if ({2}) o.collapsePanel();", target, ClientID, If(Collapsed, "true", "false"))
            If CollapseControlID <> "" Then writer.Write(" var c = document.getElementById('{0}'); if (c) c.onclick = function() {{ if (p.style.display == 'none') o.expandPanel(); else o.collapsePanel(); return false; }};", TargetClientID(CollapseControlID))
            If ExpandControlID <> "" AndAlso ExpandControlID <> CollapseControlID Then writer.Write(" var x = document.getElementById('{0}'); if (x) x.onclick = function() {{ o.expandPanel(); return false; }};", TargetClientID(ExpandControlID))
            writer.Write(" })();</script>")
        End Sub
    End Class

    Public Class ModalPopupExtender
        Inherits ExtenderControlBase

        Public Property PopupControlID As String = ""
        Public Property CancelControlID As String = ""
        Public Property OkControlID As String = ""
        Public Property BackgroundCssClass As String = ""

        Public Sub Show()
            ViewState("Shown") = True
        End Sub

        Public Sub Hide()
            ViewState("Shown") = False
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim popup As String = TargetClientID(PopupControlID)
            RenderClientObject(writer, String.Format("{{ show: function() {{ var p = document.getElementById('{0}'); p.style.display = 'block'; p.style.position = 'fixed'; p.style.zIndex = 10001; p.style.left = '10%'; p.style.top = '10%'; var b = document.getElementById('{1}_bg'); if (b) b.style.display = 'block'; }}, " &
                                                     "hide: function() {{ document.getElementById('{0}').style.display = 'none'; var b = document.getElementById('{1}_bg'); if (b) b.style.display = 'none'; }} }}", popup, ClientID))
            writer.Write("<div id=""{0}_bg"" class=""{1}"" style=""display:none;position:fixed;left:0;top:0;width:100%;height:100%;z-index:10000""></div>", ClientID, BackgroundCssClass)
            writer.Write("<script type=""text/javascript"">(function() {{ var o = window.__act['{0}']; if ({1}) o.show(); else o.hide();", ClientID, If(CBool(If(ViewState("Shown"), False)), "true", "false"))
            If TargetControlID <> "" Then writer.Write(" var t = document.getElementById('{0}'); if (t) t.onclick = function() {{ o.show(); return false; }};", TargetClientID(TargetControlID))
            If CancelControlID <> "" Then writer.Write(" var c = document.getElementById('{0}'); if (c) c.onclick = function() {{ o.hide(); return false; }};", TargetClientID(CancelControlID))
            writer.Write(" })();</script>")
        End Sub
    End Class

    Public Class HoverMenuExtender
        Inherits ExtenderControlBase

        Public Property PopupControlID As String = ""
        Public Property PopupPosition As String = ""

        ' The popup shows while the mouse is over the target
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<script type=""text/javascript"">(function() {{ var t = document.getElementById('{0}'), p = document.getElementById('{1}'); if (!t || !p) return; p.style.display = 'none'; p.style.position = 'absolute'; " &
                         "t.onmouseover = function() {{ p.style.display = 'block'; }}; t.onmouseout = function() {{ p.style.display = 'none'; }}; }})();</script>",
                         TargetClientID(TargetControlID), TargetClientID(PopupControlID))
        End Sub
    End Class

    Public Class RoundedCornersExtender
        Inherits ExtenderControlBase

        Public Property Radius As Integer = 5

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<script type=""text/javascript"">(function() {{ var t = document.getElementById('{0}'); if (t) t.style.borderRadius = '{1}px'; }})();</script>", TargetClientID(TargetControlID), Radius)
        End Sub
    End Class

End Namespace
