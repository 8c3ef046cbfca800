<%@ WebService Class="torriZa.CPMSPvt" %>
