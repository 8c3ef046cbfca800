<%@ WebService Class="torriZa.CPMStoPRIRORIOWebService2" %>
