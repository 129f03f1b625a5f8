<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="Rpt.ascx.cs" Inherits="Book.UserControls.Rpt" %>
<%@ Register Src="~/UserControls/area.ascx" TagPrefix="uc" TagName="area" %>
<p><uc:area ID="area1" runat="server" OnAreaChanged="area1_changed" />
    <asp:DropDownList ID="ddl_year" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_year_SelectedIndexChanged"></asp:DropDownList> 年
    <asp:Label ID="lbl_dt" runat="server"></asp:Label></p>
<p><asp:PlaceHolder ID="ph_month" runat="server">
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
</asp:PlaceHolder></p>
