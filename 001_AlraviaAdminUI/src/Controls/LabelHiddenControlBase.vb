' An abstract composite base that exposes a label, a required-field validator, a link button and a
' hyperlink through string and flag properties. The protected fields are not assigned here, so a
' subclass's CreateChildControls must create them before any property is used; each property calls
' EnsureChildControls to trigger that. Validation is governed by validate, which turns the
' validator on or off. ValidationGroup applies its group to the link button and validator only
' while validate is True.
Option Explicit On
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace Controls
Public MustInherit Class LabelHiddenControlBase
    Inherits WebControls.CompositeControl

#Region " Properties "
#Region " Protected "
    Protected _label As Label
    Protected _requiredfieldvalidator As RequiredFieldValidator
    Protected _linkbutton As LinkButton
	Protected _hyperlink As HyperLink

    ''' <summary>
    ''' Only tracks the flag; the validator keeps whatever Enabled and Visible state the subclass
    ''' gives it until validate is set.
    ''' </summary>
    Protected _validate As Boolean = False
    Protected _validation_group As String = String.Empty
#End Region

#Region " Public "


    Public Property label() As String
        Get
            EnsureChildControls()
            Return _label.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _label.Text = value

            ' Empty or Nothing text hides the label, so an unset label renders nothing.
            If String.IsNullOrEmpty(_label.Text) Then
                _label.Visible = False
            Else
                _label.Visible = True
            End If
        End Set
    End Property
    Public Property linkbutton() As String
        Get
            EnsureChildControls()
            Return _linkbutton.Text
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _linkbutton.Text = value
        End Set
    End Property

	Public Property cancel_text() As String
		Get
			EnsureChildControls()
			Return _hyperlink.Text
		End Get
		Set(ByVal value As String)
			EnsureChildControls()
			_hyperlink.Text = value
		End Set
	End Property

	Public Property CommandArgument() As String
		Get
            EnsureChildControls()
            Return _linkbutton.CommandArgument
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _linkbutton.CommandArgument = value
    End Set
    End Property


    Public Property label_cssclass() As String
        Get
            EnsureChildControls()
            Return _label.CssClass
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _label.CssClass = value
        End Set
    End Property

    Public Property label_tooltip() As String
        Get
            EnsureChildControls()
            Return _label.ToolTip
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _label.ToolTip = value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            EnsureChildControls()
            Return _requiredfieldvalidator.ErrorMessage
        End Get
        Set(ByVal value As String)
            EnsureChildControls()
            _requiredfieldvalidator.ErrorMessage = value
        End Set
    End Property

    Public Property validate() As Boolean
        Get
            EnsureChildControls()
            Return _validate
        End Get
        Set(ByVal value As Boolean)
            EnsureChildControls()
            _validate = value
            ' Reads the property just set, so the branch follows the new value.
            If validate Then
                EnsureChildControls()
                _requiredfieldvalidator.Enabled = True
                _requiredfieldvalidator.Visible = True
            Else
                _requiredfieldvalidator.Enabled = False
                _requiredfieldvalidator.Visible = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' The group is stored even when validate is False, but the children then get an empty group.
    ''' Set validate before ValidationGroup, because changing validate later does not reapply the
    ''' group.
    ''' </summary>
    Public Property ValidationGroup() As String
        Get
            ' Returns the stored value, not the children's group, so it can differ from what the
            ' link button actually uses.
            Return _validation_group
        End Get
        Set(ByVal value As String)
            _validation_group = value

            EnsureChildControls()
            If validate Then
                _linkbutton.ValidationGroup = _validation_group
                _requiredfieldvalidator.ValidationGroup = _validation_group

            Else
                _linkbutton.ValidationGroup = String.Empty
                _requiredfieldvalidator.ValidationGroup = String.Empty
            End If
        End Set
    End Property
#End Region

#End Region

End Class
End Namespace
