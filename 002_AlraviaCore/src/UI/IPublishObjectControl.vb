' Requires implementers to expose one read-write Boolean named Publish.
Namespace UI
Public Interface IPublishObjectControl
    Property Publish As Boolean
End Interface
End Namespace
