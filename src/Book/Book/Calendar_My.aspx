<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="Calendar_My.aspx.cs" Inherits="Book.Book.Calendar_My" %>
<%@ Register Assembly="DayPilot" Namespace="DayPilot.Web.Ui" TagPrefix="DayPilot" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>我的日历</h3>
    <p><span style="background:#3399CC">&nbsp;&nbsp;&nbsp;</span> 内部会议 <span style="background:#FF99CC">&nbsp;&nbsp;&nbsp;</span> 其他会议</p>
    <table>
        <tr style="vertical-align:top">
            <td><DayPilot:DayPilotNavigator ID="DayPilotNavigator1" runat="server" BoundDayPilotID="DayPilotCalendar1" /></td>
            <td><DayPilot:DayPilotCalendar ID="DayPilotCalendar1" runat="server" Days="7" Width="100%" BorderWidth="1"
                DataStartField="begintime" DataEndField="endtime" DataTextField="title" DataValueField="id" DataTagFields="others2"
                ContextMenuSelectionID="DayPilotMenuSelection"
                OnCommand="DayPilotCalendar1_Command" OnBeforeEventRender="DayPilotCalendar1_BeforeEventRender"
                OnEventDelete="DayPilotCalendar1_EventDelete" OnEventEdit="DayPilotCalendar1_EventEdit"
                OnEventMove="DayPilotCalendar1_EventMove" OnEventResize="DayPilotCalendar1_EventResize" /></td>
        </tr>
    </table>
    <DayPilot:DayPilotMenu ID="DayPilotMenuSelection" runat="server">
        <DayPilot:MenuItem Text="预定" NavigateUrl="addbook.aspx?from={0}&amp;to={1}" />
    </DayPilot:DayPilotMenu>
</asp:Content>
