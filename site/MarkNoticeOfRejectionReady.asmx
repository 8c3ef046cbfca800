<%@ WebService Class="torriZa.MarkNoticeOfRejectionReady" %>
