Option Strict On
Option Explicit On

Namespace Webpages
Partial Public Class EmbeddedControls
End Class
End Namespace
