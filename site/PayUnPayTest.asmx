<%@ WebService Class="torriZa.PayUnPayTest" %>
