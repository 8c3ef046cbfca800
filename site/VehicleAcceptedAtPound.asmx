<%@ WebService Class="torriZa.VehicleAcceptedAtPound" %>
