<%@ Control Inherits="Alravia.Core.UI.NodeControlBase" %>
<div class="nodecontrol">Alravia node control</div>
