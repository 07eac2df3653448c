' A composite control that runs a two-step confirmation inside a wrapping label. At first only the
' start link shows. Its postback bubbles a "ShowPanel" command to OnBubbleEvent, which reveals the
' message panel, the commit link and the cancel link, and hides the start link. The commit link
' bubbles a "Commit" command, which OnBubbleEvent turns into the Click event. Every public
' property except container_cssclass forwards to a child control, so each one calls
' EnsureChildControls before touching it.
Option Explicit On
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls
''' <summary>
''' Represents a control that has a start button. It shows the start button, 
''' and when start is pressed, shows a commit button all inside a panel.  Once
''' pressed, it can be used to commit to an action.
''' </summary>
Public Class CommitWizard
    Inherits WebControls.CompositeControl
    Implements INamingContainer

    ''' <summary>
    ''' Raised only when the commit link is pressed; handlers receive the link's CommandEventArgs,
    ''' so the CommandArgument set on this control reaches them.
    ''' </summary>
    Public Event Click As EventHandler

#Region "Properties"

#Region "From Controls"
    Private _wrapper As WebControls.Label
    Private _panel As WebControls.Label
    Private _lb_commit As WebControls.LinkButton
    Private _lb_start As WebControls.LinkButton
    Private _hyp_cancel As WebControls.HyperLink
    
#End Region
#Region " Private "
    ''' <summary>
    ''' Kept in a field rather than on the panel, and copied to the panel only inside
    ''' CreateChildControls, so it must be set before the children are built to take effect.
    ''' </summary>
    Private _container_cssclass As String
#End Region


#Region "Public"
    Public Property wrapper_cssclass() As String
        Get
            EnsureChildControls()
            Return _wrapper.CssClass
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _wrapper.CssClass = value
        End Set
    End Property

    Public Property container_visible() As Boolean
        Get
            EnsureChildControls()
            Return _panel.Visible
        End Get
        Set(ByVal value As Boolean)
            EnsureChildControls()
            _panel.Visible = value
        End Set
    End Property

    Public Property commit_text() As String
        Get
            EnsureChildControls()
            Return _lb_commit.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _lb_commit.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Stored on the commit link alone, which is why it comes back in the CommandEventArgs passed
    ''' to Click.
    ''' </summary>
    Public Property CommandArgument() As String
        Get
            EnsureChildControls()
            Return _lb_commit.CommandArgument
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _lb_commit.CommandArgument = value
        End Set
    End Property


    Public Property start_text() As String
        Get
            EnsureChildControls()
            Return _lb_start.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _lb_start.Text = value
        End Set
    End Property

    Public Property cancel_text() As String
        Get
            EnsureChildControls()
            Return _hyp_cancel.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _hyp_cancel.Text = value
        End Set
    End Property

    Public Property container_cssclass() As String
        Get
            Return _container_cssclass
        End Get
        Set(ByVal value As String)
            _container_cssclass = value
        End Set
    End Property

    Dim _message As LiteralControl
    Public Property message() As String
        Get
            EnsureChildControls()
            Return _message.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _message.Text = value
        End Set
    End Property

    Private _ValidationGroup As String
    ''' <summary>
    ''' The getter reads only the start link, while the setter gives the same group to both the
    ''' start and commit links.
    ''' </summary>
    Public Property ValidationGroup() As String
        Get
            EnsureChildControls()
            Return _lb_start.ValidationGroup
        End Get
        Set(ByVal Value As String)
            EnsureChildControls()
            _lb_start.ValidationGroup = Value
            _lb_commit.ValidationGroup = Value
        End Set
    End Property


    Private _CausesValidation As Boolean
    ''' <summary>
    ''' Because EnsureChildControls runs first, setting this overrides the False that
    ''' CreateChildControls gives the start link.
    ''' </summary>
    Public Property Causesvalidation() As Boolean
        Get
            EnsureChildControls()
            Return _lb_start.CausesValidation
        End Get
        Set(ByVal Value As Boolean)
            EnsureChildControls()
            _lb_start.CausesValidation = Value
            _lb_commit.CausesValidation = Value
        End Set
    End Property


#End Region
#End Region

#Region "Creating Child Controls"
    Protected Overrides Sub CreateChildControls()
        MyBase.CreateChildControls()

        _message = New Web.UI.LiteralControl
        _message.Text = "You need to commit to doing this action."
        
        _wrapper = New WebControls.Label

        ' The panel is a Label, so it renders as a span around the message, and it stays hidden
        ' until a "ShowPanel" command arrives.
        _panel = New WebControls.Label
        _panel.CssClass = _container_cssclass
        _panel.Controls.Add(_message)
        _panel.Visible = False
        _wrapper.Controls.Add(_panel)

        _lb_commit = New WebControls.LinkButton
        _lb_commit.CommandName = "Commit"
        _lb_commit.Text = "Commit"

        _lb_commit.CssClass = "button enriched"
        _lb_commit.Visible = False
        _wrapper.Controls.Add(_lb_commit)

        _hyp_cancel = New WebControls.HyperLink
        ' Cancel navigates to the current path and query instead of posting back, so the page is
        ' requested afresh and the control starts again from the defaults set here.
        _hyp_cancel.NavigateUrl = Web.HttpContext.Current.Request.Url.PathAndQuery
        _hyp_cancel.Text = "Cancel"
        _hyp_cancel.CssClass = "button enriched"
        _hyp_cancel.Visible = False
        _wrapper.Controls.Add(_hyp_cancel)

        ' Added last, so it renders after the hidden commit and cancel links; clicking it runs no
        ' validation by default.
        _lb_start = New WebControls.LinkButton
        _lb_start.Text = "Start"
        _lb_start.CommandName = "ShowPanel"
        _lb_start.CausesValidation = False
        _wrapper.Controls.Add(_lb_start)

        Controls.Add(_wrapper)
    End Sub
#End Region

#Region "Handling Events"
    ''' <summary>
    ''' Handles bubbling up events.
    ''' </summary>
    Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal e As EventArgs) _
    As Boolean

        ' Stays False for "ShowPanel" and for anything that is not a command, so those events keep
        ' bubbling to parent controls; only "Commit" stops here.
        Dim handled As Boolean = False

        If TypeOf e Is System.Web.UI.WebControls.CommandEventArgs Then
            Dim commandargs As System.Web.UI.WebControls.CommandEventArgs = DirectCast(e, System.Web.UI.WebControls.CommandEventArgs)
            Select Case commandargs.CommandName
                Case "Commit"
                    OnClick(commandargs)
                    handled = True
                Case "ShowPanel"
                    _panel.Visible = True
                    _lb_commit.Visible = True
                    _hyp_cancel.Visible = True
                    _lb_start.Visible = False
                    ' Appends to the control's own class each time, so "wizard" becomes "wizard
                    ' active".
                    MyBase.CssClass &= " active"

            End Select

        End If
        Return handled
    End Function

    ''' <summary>
    ''' Overridable so a subclass can act before or instead of raising Click.
    ''' </summary>
    Protected Overridable Sub OnClick(ByVal e As EventArgs)
        RaiseEvent Click(Me, e)
    End Sub
#End Region

End Class
End Namespace
