<%@ Page Language="C#" AutoEventWireup="true" Inherits="helpdesk.admin.DingTalk_Dept" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>钉钉部门</title>
</head>
<body>
    <form id="form1" runat="server">
        <table style="width: 100%">
            <tr>
                <td style="width: 260px; vertical-align: top">
                    <asp:TreeView ID="tv1" runat="server">
                        <Nodes>
                            <asp:TreeNode Text="钉钉部门" NavigateUrl="Dingtalk_Dept_Users.aspx" Target="_right"></asp:TreeNode>
                        </Nodes>
                    </asp:TreeView>
                </td>
                <td style="vertical-align: top"><iframe name="_right" src="Dingtalk_Dept_Users.aspx" style="width: 100%; height: 600px; border: 0"></iframe></td>
            </tr>
        </table>
    </form>
</body>
</html>
