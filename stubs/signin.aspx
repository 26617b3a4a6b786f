<%@ Page Language="C#" AutoEventWireup="false" Inherits="stubs_signin" %>
<%-- Stand-in for the larger program's sign-in page. --%>
<!DOCTYPE html>
<html>
<head><title>Sign-in stand-in</title>
<script type="text/javascript">
function openMyRadWindow(url, width, height) { window.open(url, "_blank", "width=" + width + ",height=" + height); }
</script>
</head>
<body style="margin:0"><iframe src="<%= ReturnUrl() %>" style="border:0;width:100%;height:100vh"></iframe></body>
</html>
