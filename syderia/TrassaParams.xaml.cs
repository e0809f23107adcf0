using System.Diagnostics.CodeAnalysis;

namespace syderia
{
    /// <summary>
    /// Interaction logic for TrassaParams.xaml
    /// </summary>
    public partial class TrassaParams
    {



        public TrassaParams()
        {
            // Loads the XAML; TreeTrs stays null until this runs.
            InitializeComponent();
        }
    }
}
