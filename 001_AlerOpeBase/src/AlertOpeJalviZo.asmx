<%@ WebService Class="AlerOpeBase.AlertOpeJalviZo" %>
