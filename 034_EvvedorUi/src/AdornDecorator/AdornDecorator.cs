using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace Evvedor.Ui.AdornDecorator
{
    /// <summary>
    /// Adorner that dims the adorned element with a translucent black overlay.
    /// </summary>
    internal class AdornDecorator : Adorner
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AdornDecorator"/> class.
        /// </summary>
        /// <param name="adornedElement">The element to apply the adorn effect</param>
        public AdornDecorator(UIElement adornedElement)
         : base(adornedElement)
        {
        }

        /// <summary>
        /// Attaches the adorner layer based on the target element
        /// </summary>
        /// <param name="elementToHost">The element to host the adorner layer</param>
        /// <param name="hostElement">The element to be adorned</param>
        public static void AttachAdorner(Adorner elementToHost, Visual hostElement)
        {
            // GetAdornerLayer returns null when no AdornerLayer exists above the element. Nothing
            // is attached then.
            var adornerLayer = AdornerLayer.GetAdornerLayer(hostElement);
            adornerLayer?.Add(elementToHost);
        }

        /// <summary>
        /// Dettaches the adorner from the target element
        /// </summary>
        /// <param name="adornedElement">The element to dettach the adorner</param>
        public static void DettachAdorner(Visual adornedElement)
        {
            var adornerLayer = AdornerLayer.GetAdornerLayer(adornedElement);

            if (adornerLayer is null)
            {
                return;
            }

            // Removes every adorner on the element, not only those of this type.
            var adorners = adornerLayer.GetAdorners((UIElement)adornedElement);
            if (adorners is null)
            {
                return;
            }

            foreach (var adorn in adorners)
            {
                adornerLayer.Remove(adorn);
            }
        }

        /// <summary>
        /// Override the radering portion of the adorner
        /// </summary>
        /// <param name="drawingContext">The object to draw downlevel content</param>
        protected override void OnRender(DrawingContext drawingContext)
        {
            // At opacity 0.35, about 65% of the content beneath shows through.
            var adorn = new SolidColorBrush
            {
                Color = Colors.Black,
                Opacity = 0.35
            };
            // An Adorner measures to its adorned element's size, so this rectangle covers the
            // whole element.
            drawingContext.DrawRectangle(adorn, null, new Rect(new Point(0, 0), DesiredSize));
            base.OnRender(drawingContext);
        }
    }
}
