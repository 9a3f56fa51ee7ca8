/*
 * Builds a Color with alpha 0 whose red, green and blue are the integer's first three bytes in
 * machine order.
 */
using System;
using System.Text;
using System.Drawing;

namespace VALRETIA.SETool.CamModeler
{
    internal class SEColor
    {
        internal static Color ToDrawingColor(Int64 ColorIn)
        {
            byte [] bgr = BitConverter.GetBytes(ColorIn);
            return Color.FromArgb(0, bgr[0], bgr[1], bgr[2]);
        }
    }
}
