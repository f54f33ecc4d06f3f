<%@ WebService Class="ajxtool" %>
