<%@ WebService Class="torriZa.CPMSPermits" %>
