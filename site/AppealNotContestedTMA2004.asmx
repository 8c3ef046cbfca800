<%@ WebService Class="torriZa.AppealNotContestedTMA2004" %>
