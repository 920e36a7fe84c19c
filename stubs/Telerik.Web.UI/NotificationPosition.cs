// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX), written for this project from its callers.
namespace Telerik.Web.UI
{
    /// <summary>Where a notification appears on the page.</summary>
    public enum NotificationPosition
    {
        TopLeft, TopCenter, TopRight, MiddleLeft, Center, MiddleRight, BottomLeft, BottomCenter, BottomRight
    }
}
