<%@ WebService Class="torriZa.CPMSPvt2" %>
