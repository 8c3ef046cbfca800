<%@ WebService Class="torriZa.CPMSPermits2" %>
