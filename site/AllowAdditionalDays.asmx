<%@ WebService Class="torriZa.AllowAdditionalDays" %>
