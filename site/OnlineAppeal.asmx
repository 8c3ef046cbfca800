<%@ WebService Class="torriZa.OnlineAppeal" %>
