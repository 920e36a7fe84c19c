<%@ Page Language="C#" %>
<!DOCTYPE html>
<html dir="rtl">
<head><title>اتوماسیون اداری</title></head>
<body>
    <p>برای دیدن این صفحه ابتدا <a href="pLogin.aspx" target="_top">وارد سامانه شوید</a>.</p>
</body>
</html>
