<%@ WebService Class="torriZa.MarkNoticeOfAcceptanceReadyTMA2004" %>
