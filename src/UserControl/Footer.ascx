<%@ Control Language="C#" Inherits="UserControl_Footer" %>
<div class="footer">Back Office - Inventory</div>
