<%@ WebService Class="torriZa.ChangePVTRemovalStage" %>
