<%@ Page Language="C#" AutoEventWireup="true" Inherits="Dotnet.Admin.Upload" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>上传文件</title>
    <script>
        // called by the upload window with the saved file
        function AddAttach(cid, divname, pathname, filename) {
            var div = document.createElement('div');
            div.id = divname;
            div.innerHTML = '<a></a> <a>裁剪</a>';
            div.children[0].href = pathname;
            div.children[0].textContent = filename;
            div.children[1].href = 'Upload2.aspx?orginFile=' + encodeURIComponent(pathname);
            document.getElementById(cid).appendChild(div);
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h2>上传文件</h2>
        <p><input type="button" value="上传" onclick="window.open('../SimlpeUploadFile.aspx?cid=files', 'upload', 'width=400,height=200');" /></p>
        <div id="files"></div>
    </form>
</body>
</html>
