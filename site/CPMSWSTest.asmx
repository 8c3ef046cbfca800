<%@ WebService Class="torriZa.CPMSWSTest" %>
