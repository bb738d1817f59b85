// Stand-in for the Xceed validation provider (namespace Xceed.Validation). The parts only create
// one and set its icon; no validation rules are attached anywhere. Written for this project.
using System.ComponentModel;
using System.Drawing;

namespace Xceed.Validation
{
    public class ValidationProvider : Component, ISupportInitialize
    {
        /// <summary>The icon shown beside a control that fails validation.</summary>
        public Icon Icon { get; set; }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}
