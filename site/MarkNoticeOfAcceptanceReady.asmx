<%@ WebService Class="torriZa.MarkNoticeOfAcceptanceReady" %>
