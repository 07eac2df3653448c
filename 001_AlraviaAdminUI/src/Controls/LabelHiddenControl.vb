' Two composite ASP.NET server controls, each building a label, one input (a drop-down list or a
' text box), a Save link button, a Cancel hyperlink and a required-field validator inside its own
' naming container. Save posts back with command name "Click", which bubbles up to OnBubbleEvent
' and is re-raised as the control's Click event. The validator and Save button share one
' validation group taken from the control's ClientID. Properties that reach into child controls
' call EnsureChildControls first, so they work even before the control tree is otherwise built.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls

    Public Class LabelHiddenDropDownBox
        Inherits LabelHiddenControlBase
        Implements INamingContainer

        Public Event Click As EventHandler

        Private _dropdownlist As DropDownList
        Private _InitialValue As String

        Protected Overrides Sub CreateChildControls()
            MyBase.CreateChildControls()

            ' Using ClientID as the group keeps each instance's Save button from firing the
            ' validators of other instances on the same page.
            Me._validation_group = Me.ClientID

            Me._dropdownlist = New DropDownList
            Me._dropdownlist.ID = "ddl"

            Me._label = New Label
            Me._label.Text = "Label for dropdownlist"
            ' With AssociatedControlID set, the label renders as an HTML label pointing at the
            ' list, so clicking the text focuses it.
            Me._label.AssociatedControlID = Me._dropdownlist.ID
            Me.Controls.Add(Me._label)
            Me.Controls.Add(Me._dropdownlist)

            Me._linkbutton = New LinkButton
            Me._linkbutton.Text = "Save"
            ' OnBubbleEvent matches this exact string, so renaming it on one side stops the Click
            ' event from being raised.
            Me._linkbutton.CommandName = "Click"
            Me._linkbutton.ValidationGroup = Me._validation_group
            Me._linkbutton.CssClass = "save"
            Me.Controls.Add(Me._linkbutton)

            Me._hyperlink = New HyperLink
            Me._hyperlink.Text = "Cancel"
            ' Cancel is a plain link back to the current path and query, so it reloads the page
            ' without posting back and drops unsaved input.
            Me._hyperlink.NavigateUrl = HttpContext.Current.Request.Url.PathAndQuery
            Me._hyperlink.CssClass = "cancel"
            Me.Controls.Add(Me._hyperlink)

            ' This can only switch validation off, never on, and it reads InitialValue only here,
            ' so InitialValue must be set before the child controls are created to have any
            ' effect.
            If String.IsNullOrEmpty(Me._InitialValue) Then
                Me._validate = False
            End If

            Me._requiredfieldvalidator = New RequiredFieldValidator
            Me._requiredfieldvalidator.ControlToValidate = Me._dropdownlist.ID
            ' The validator fails while the selected value equals InitialValue; for example, with
            ' InitialValue "-1" and a first item valued "-1", leaving that item selected blocks
            ' Save.
            Me._requiredfieldvalidator.InitialValue = Me._InitialValue
            Me._requiredfieldvalidator.Display = ValidatorDisplay.Dynamic
            Me._requiredfieldvalidator.Enabled = Me._validate
            ' Hiding the validator as well as disabling it means no error markup is rendered when
            ' validation is off.
            Me._requiredfieldvalidator.Visible = Me._validate
            Me._requiredfieldvalidator.ValidationGroup = Me._validation_group
            Me.Controls.Add(Me._requiredfieldvalidator)
        End Sub

        ''' <summary>
        ''' Returning True stops the Click command from bubbling to parent controls; any other event
        ''' returns False and keeps travelling upward.
        ''' </summary>
        Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal e As EventArgs) As Boolean
            Dim handled As Boolean = False

            If TypeOf e Is CommandEventArgs Then
                Dim ce As CommandEventArgs = DirectCast(e, CommandEventArgs)

                If ce.CommandName = "Click" Then
                    OnClick(ce)
                    handled = True
                End If
            End If

            Return handled
        End Function

        ''' <summary>
        ''' Binds only the inner list and does not call the base implementation.
        ''' </summary>
        Public Overrides Sub DataBind()
            Me._dropdownlist.DataBind()
        End Sub

        ''' <summary>
        ''' Handy for adding a placeholder after binding, such as Insert(0, "Select", "-1") to pair
        ''' with InitialValue "-1".
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal Text As String, ByVal Value As String)
            Me._dropdownlist.Items.Insert(index, New ListItem(Text, Value))
        End Sub

        Protected Overridable Sub OnClick(ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Public Property dropdownlist_cssclass() As String
            Get
                EnsureChildControls()
                Return Me._dropdownlist.CssClass
            End Get
            Set(ByVal value As String)
                EnsureChildControls()
                Me._dropdownlist.CssClass = value
            End Set
        End Property

        Public Property dropdownlist() As DropDownList
            Get
                EnsureChildControls()
                Return Me._dropdownlist
            End Get
            Set(ByVal value As DropDownList)
                EnsureChildControls()
                Me._dropdownlist = value
            End Set
        End Property

        Public Property InitialValue() As String
            Get
                Return Me._InitialValue
            End Get
            Set(ByVal value As String)
                Me._InitialValue = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Same layout as the drop-down control but with a text box; there is no InitialValue, so
    ''' whether it validates depends only on _validate as the base leaves it.
    ''' </summary>
    Public Class LabelHiddenTextbox
        Inherits LabelHiddenControlBase
        Implements INamingContainer

        Public Event Click As EventHandler

        Private _textbox As TextBox

        Protected Overrides Sub CreateChildControls()
            MyBase.CreateChildControls()

            Me._validation_group = Me.ClientID

            Me._textbox = New TextBox
            Me._textbox.ID = "txt"

            Me._label = New Label
            Me._label.Text = "Label for textbox"
            Me._label.AssociatedControlID = Me._textbox.ID
            Me.Controls.Add(Me._label)
            Me.Controls.Add(Me._textbox)

            Me._linkbutton = New LinkButton
            Me._linkbutton.Text = "Save"
            Me._linkbutton.CommandName = "Click"
            Me._linkbutton.ValidationGroup = Me._validation_group
            Me._linkbutton.CssClass = "save"
            Me.Controls.Add(Me._linkbutton)

            Me._hyperlink = New HyperLink
            Me._hyperlink.Text = "Cancel"
            Me._hyperlink.NavigateUrl = HttpContext.Current.Request.Url.PathAndQuery
            Me._hyperlink.CssClass = "cancel"
            Me.Controls.Add(Me._hyperlink)

            Me._requiredfieldvalidator = New RequiredFieldValidator
            Me._requiredfieldvalidator.ControlToValidate = Me._textbox.ID
            Me._requiredfieldvalidator.Display = ValidatorDisplay.Dynamic
            ' Without an InitialValue, the validator fails when the text box is empty.
            Me._requiredfieldvalidator.Enabled = Me._validate
            Me._requiredfieldvalidator.Visible = Me._validate
            Me._requiredfieldvalidator.ValidationGroup = Me._validation_group
            Me.Controls.Add(Me._requiredfieldvalidator)
        End Sub

        Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal e As EventArgs) As Boolean
            Dim handled As Boolean = False

            If TypeOf e Is CommandEventArgs Then
                Dim ce As CommandEventArgs = DirectCast(e, CommandEventArgs)

                If ce.CommandName = "Click" Then
                    OnClick(ce)
                    handled = True
                End If
            End If

            Return handled
        End Function

        Protected Overridable Sub OnClick(ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        ''' <summary>
        ''' Reads the text box directly, so after a postback the value comes from the recreated
        ''' child control.
        ''' </summary>
        Public Property Text() As String
            Get
                EnsureChildControls()
                Return Me._textbox.Text
            End Get
            Set(ByVal value As String)
                EnsureChildControls()
                Me._textbox.Text = value
            End Set
        End Property

        Public Property textbox_cssclass() As String
            Get
                EnsureChildControls()
                Return Me._textbox.CssClass
            End Get
            Set(ByVal value As String)
                EnsureChildControls()
                Me._textbox.CssClass = value
            End Set
        End Property

        Public Property textbox_rows() As Integer
            Get
                EnsureChildControls()
                Return Me._textbox.Rows
            End Get
            Set(ByVal value As Integer)
                EnsureChildControls()
                Me._textbox.Rows = value

                ' Any value above 1 makes a multi-line text area; 1, 0 or a negative number is
                ' normalised to one row and single-line mode, so setting 5 gives a five-row area
                ' and setting 0 gives a plain input.
                If Me._textbox.Rows > 1 Then
                    Me._textbox.TextMode = TextBoxMode.MultiLine
                Else
                    Me._textbox.Rows = 1
                    Me._textbox.TextMode = TextBoxMode.SingleLine
                End If
            End Set
        End Property

    End Class

End Namespace
