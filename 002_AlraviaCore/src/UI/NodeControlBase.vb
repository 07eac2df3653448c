' Base class that ties a control to one node_control_id and reads that id's ControlSetting values.
' Settings loads the dictionary on first read and keeps it, and every GetSettingAs reader goes
' through it, so the id must be set before any setting is read. SaveSetting writes through
' ControlSetting without updating the cached dictionary.
Imports Alravia.Base.UI
Imports Alravia.Core.BLL
Namespace UI
Public MustInherit Class NodeControlBase
    Inherits BaseControl
    Implements INodeControlUserControl

#Region " Variables "

    Private _node_control_id As Int32

#End Region

    Public Property node_control_id As Int32 Implements INodeControlUserControl.node_control_id
        Get
            Return Me._node_control_id
        End Get
        Set(ByVal value As Int32)
            Me._node_control_id = value
        End Set
    End Property

    Public Function SaveSetting(ByVal name As String,
                                ByVal value As String,
                                Optional ByVal always_replicate_on_publish As Boolean = True) As Boolean
        'this is the feature that replicates settings from the working to the live publishing table
        'if we are storing settings in component system to be published to live we want to always 
        'replicate DO NOT make overides here during upgrades that would break the replication of settings to live.
        Return ControlSetting.InsertUpdateControlSetting(Me.node_control_id,
                                                         name, value,
                                                         always_replicate_on_publish)
    End Function

    ''' <summary>
    ''' A missing key gives an empty string rather than an exception, and the two numeric readers
    ''' below rely on that.
    ''' </summary>
    Public Function GetSettingAsString(ByVal key As String) As String
        If Me.Settings.ContainsKey(key) Then
            Return Me.Settings(key).value
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' An absent or empty value returns Nothing, which is 0 for Int32. Non-numeric text makes CInt
    ''' throw, and "12.5" rounds to 12.
    ''' </summary>
    Public Function GetSettingAsInteger(ByVal key As String) As Int32
        Dim val As String = GetSettingAsString(key)
        If Not String.IsNullOrEmpty(val) Then Return CInt(val)
        Return Nothing
    End Function
    Public Function GetSettingAsDouble(ByVal key As String) As Double
        Dim val As String = GetSettingAsString(key)
        If Not String.IsNullOrEmpty(val) Then Return CDbl(val)
        Return Nothing
    End Function
    ''' <summary>
    ''' Only the presence of the key is checked here. A missing key gives Guid.Empty, but a present
    ''' empty or malformed value makes the constructor throw.
    ''' </summary>
    Public Function GetSettingAsGuid(ByVal key As String) As Guid
        Dim val As Guid
        If Me.Settings.ContainsKey(key) Then
            val = New Guid(Me.Settings(key).value)
            Return val
        End If
        Return val
    End Function
    ''' <summary>
    ''' A missing key gives DateTime.MinValue. Stored text is parsed with the current culture's
    ''' rules.
    ''' </summary>
    Public Function GetSettingAsDateTime(ByVal key As String) As DateTime
        If Me.Settings.ContainsKey(key) Then
            Return DateTime.Parse(Me.Settings(key).value)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' A missing key gives False. CBool accepts "True" or "False", or numeric text, where "0" is
    ''' False.
    ''' </summary>
    Public Function GetSettingAsBoolean(ByVal key As String) As Boolean
        If Me.Settings.ContainsKey(key) Then
            Return CBool(Me.Settings(key).value)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Fetches the NodeControl again on every access; unlike Settings, nothing is cached.
    ''' </summary>
    Public ReadOnly Property node_control As NodeControl
        Get
            Return NodeControl.GetNodeControl(Me.node_control_id)
        End Get
    End Property

    Private _settings As Dictionary(Of String, ControlSetting)
    Public ReadOnly Property Settings As Dictionary(Of [String], ControlSetting) Implements INodeControlUserControl.Settings
        Get
            ' Changing node_control_id after the first read does not reload this dictionary.
            If _settings Is Nothing Then _settings = ControlSetting.GetControlSettingsDictionary(Me.node_control_id)

            Return _settings
        End Get
    End Property

End Class

End Namespace

Namespace UI
Public Interface INodeControlUserControl
    Property node_control_id() As Int32
    ReadOnly Property Settings() As Dictionary(Of [String], Alravia.Core.BLL.ControlSetting)
End Interface
End Namespace
