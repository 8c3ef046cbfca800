<%@ WebService Class="torriZa.CPMStoPRIRORIOWebService" %>
