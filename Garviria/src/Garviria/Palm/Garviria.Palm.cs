/*
 * Declares a callback type that reports progress as a numerator over a denominator.
 */
using Garviria.Data;
using System.Windows.Forms;

namespace Garviria.Palm
{
   public delegate void ProgressCallback(int numerator, int denominator);
}
