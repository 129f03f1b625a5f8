<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Book_Category_Area.aspx.cs" Inherits="Book.Admin.Book_Category_Area" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>区域管理</title>
    <style>.star { cursor: pointer; color: orange; }</style>
    <script>
        // the head box ticks or clears every row box
        function chkAll() {
            var all = document.getElementById('chk_all');
            all.onclick = function () {
                var boxes = document.getElementsByName('chk_id');
                for (var i = 0; i < boxes.length; i++) boxes[i].checked = all.checked;
                reRender();
            };
        }
        // a full star marks the default area; clicking another star makes that area the default
        function renderStar() {
            var stars = document.getElementsByClassName('star');
            for (var i = 0; i < stars.length; i++) {
                stars[i].innerHTML = stars[i].getAttribute('data-default') == '1' ? '★' : '☆';
                stars[i].onclick = function () {
                    var x = new XMLHttpRequest();
                    x.open('GET', 'Book_Category_Area.aspx?t=set&id=' + this.getAttribute('data-id'));
                    x.onload = function () { location.href = 'Book_Category_Area.aspx'; };
                    x.send();
                };
            }
        }
        // hf_ids carries the ticked ids to the delete button
        function reRender() {
            var boxes = document.getElementsByName('chk_id'), ids = [];
            for (var i = 0; i < boxes.length; i++) {
                boxes[i].onclick = reRender;
                if (boxes[i].checked) ids.push(boxes[i].value);
            }
            document.getElementById('hf_ids').value = ids.join(',');
        }
        window.onload = function () { chkAll(); renderStar(); reRender(); };
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server"></asp:ScriptManager>
        <asp:SqlDataSource ID="sds" runat="server" ConnectionString="<%$ ConnectionStrings:connectionstring %>"
            SelectCommand="select id, areaname, areavalue, orderid, isdefault from book_category_area order by orderid"></asp:SqlDataSource>
        <h2>区域管理</h2>
        <asp:UpdatePanel ID="pnl1" runat="server">
            <ContentTemplate>
                <p>区域名：<asp:TextBox ID="txt_areaname" runat="server"></asp:TextBox>
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txt_areaname" ErrorMessage="*"></asp:RequiredFieldValidator>
                    排序：<asp:TextBox ID="txt_orderid" runat="server" Text="0"></asp:TextBox>
                    <asp:Button ID="btn_add" runat="server" Text="添加" OnClick="btn_add_Click" /></p>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdatePanel ID="pnl2" runat="server" UpdateMode="Conditional">
            <ContentTemplate>
                <input type="hidden" id="hf_ids" name="hf_ids" />
                <asp:ListView ID="lv_lists" runat="server" DataSourceID="sds">
                    <LayoutTemplate>
                        <table>
                            <tr><th><input type="checkbox" id="chk_all" /></th><th>区域名</th><th>排序</th><th>默认</th></tr>
                            <tr id="itemPlaceholder" runat="server"></tr>
                        </table>
                    </LayoutTemplate>
                    <ItemTemplate>
                        <tr><td><input type="checkbox" name="chk_id" value="<%# Eval("id") %>" /></td><td><%# Eval("areaname") %></td>
                            <td><%# Eval("orderid") %></td><td><span class="star" data-id="<%# Eval("id") %>" data-default="<%# Eval("isdefault") %>"></span></td></tr>
                    </ItemTemplate>
                </asp:ListView>
                <p><asp:Button ID="btn_del" runat="server" Text="删除选中" CausesValidation="false" OnClick="btn_del_Click" OnClientClick="return confirm('确定删除？');" /></p>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
