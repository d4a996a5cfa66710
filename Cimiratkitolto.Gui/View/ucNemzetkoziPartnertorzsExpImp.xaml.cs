namespace Cimiratkitolto.Gui.View
{
	using System.Windows.Controls;

	/// <summary>
	/// Interaction logic for ucNemzetkoziPartnertorzsExpImp.xaml.
	/// </summary>
	public partial class ucNemzetkoziPartnertorzsExpImp : UserControl
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="ucNemzetkoziPartnertorzsExpImp"/> class.
		/// </summary>
		public ucNemzetkoziPartnertorzsExpImp()
        {
            // This view has no code-behind logic; its export or import choice, file name and
            // column grid are defined in the markup.
            this.InitializeComponent();
        }
    }
}
