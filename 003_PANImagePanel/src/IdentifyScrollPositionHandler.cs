/*
 * Declares the parameterless callback type the image panel raises after each draw.
 */
namespace PAN_ImagePanel
{
    public delegate void IdentifyScrollPositionHandler();
}
