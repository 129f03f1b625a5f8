<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Cld.aspx.cs" Inherits="Book.Book.Cld" %>
<%@ Register Assembly="DayPilot" Namespace="DayPilot.Web.Ui" TagPrefix="DayPilot" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>会议日程</title>
    <script>
        function shift(sign) {
            var box = document.getElementById('TextBox1');
            var days = parseInt(document.getElementById('ddl_selectdays').value, 10);
            var d = new Date(box.value.replace(/-/g, '/'));
            if (isNaN(d.getTime())) { d = new Date(); }
            d.setDate(d.getDate() + sign * days);
            box.value = d.getFullYear() + '-' + ('0' + (d.getMonth() + 1)).slice(-2) + '-' + ('0' + d.getDate()).slice(-2);
            return true;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Panel ID="pnl" runat="server">
            <p><asp:Label ID="Label2" runat="server"></asp:Label> 的会议 <asp:Label ID="Label1" runat="server"></asp:Label></p>
            <p>
                <asp:DropDownList ID="ddl_selectdays" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_selectdays_SelectedIndexChanged">
                    <asp:ListItem Value="1">1天</asp:ListItem>
                    <asp:ListItem Value="5">5天</asp:ListItem>
                    <asp:ListItem Value="7">7天</asp:ListItem>
                </asp:DropDownList>
                <asp:Button ID="btn_pre" runat="server" Text="&lt;" OnClientClick="return shift(-1);" OnClick="ddl_selectdays_SelectedIndexChanged2" />
                <input type="text" id="TextBox1" runat="server" size="10" />
                <asp:Button ID="Button1" runat="server" Text="转到" OnClick="ddl_selectdays_SelectedIndexChanged2" />
                <asp:Button ID="btn_next" runat="server" Text="&gt;" OnClientClick="return shift(1);" OnClick="ddl_selectdays_SelectedIndexChanged2" />
            </p>
            <DayPilot:DayPilotCalendar ID="dpl_day" runat="server" Days="1" BorderWidth="1" Width="100%"
                DataStartField="begintime" DataEndField="endtime" DataTextField="title" DataValueField="id" />
        </asp:Panel>
    </form>
</body>
</html>
