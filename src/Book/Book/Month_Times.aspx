<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="Month_Times.aspx.cs" Inherits="Book.Book.Month_Times" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <style>
        .tbheader { background: #eee; text-align: center; }
        .weekday { color: #c00; }
        .hd { text-align: left; white-space: nowrap; }
        .tbcell { text-align: center; }
        .contleave { cursor: pointer; color: #06c; }
        .btn { margin-right: .5em; }
        .bg-green { background: #3c3; color: #fff; }
    </style>
    <script>
        function Pop(url, width, height, title) {
            window.open(url, '_blank', 'width=' + width + ',height=' + height);
        }
    </script>
    <asp:ScriptManager ID="ScriptManager1" runat="server"></asp:ScriptManager>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <p>
                <asp:DropDownList ID="ddl_year" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_year_SelectedIndexChanged"></asp:DropDownList> 年
                <asp:PlaceHolder ID="ph_month" runat="server">
                    <asp:LinkButton ID="lb_m1" runat="server" CommandArgument="1" OnClick="lbm_click">1月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m2" runat="server" CommandArgument="2" OnClick="lbm_click">2月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m3" runat="server" CommandArgument="3" OnClick="lbm_click">3月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m4" runat="server" CommandArgument="4" OnClick="lbm_click">4月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m5" runat="server" CommandArgument="5" OnClick="lbm_click">5月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m6" runat="server" CommandArgument="6" OnClick="lbm_click">6月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m7" runat="server" CommandArgument="7" OnClick="lbm_click">7月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m8" runat="server" CommandArgument="8" OnClick="lbm_click">8月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m9" runat="server" CommandArgument="9" OnClick="lbm_click">9月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m10" runat="server" CommandArgument="10" OnClick="lbm_click">10月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m11" runat="server" CommandArgument="11" OnClick="lbm_click">11月</asp:LinkButton>
                    <asp:LinkButton ID="lb_m12" runat="server" CommandArgument="12" OnClick="lbm_click">12月</asp:LinkButton>
                </asp:PlaceHolder>
            </p>
            <table id="tbl_cal" runat="server" border="1" cellpadding="3" style="border-collapse:collapse"></table>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
