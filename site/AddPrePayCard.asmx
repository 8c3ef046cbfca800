<%@ WebService Class="torriZa.AddPrePayCard" %>
