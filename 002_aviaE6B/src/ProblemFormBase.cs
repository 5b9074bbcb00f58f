using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices; // Para invocar a la función CreateProcess


namespace aviaE6B { 
	/// <summary>
	/// A Form class with predefined buttons and a predefined layout.
	/// </summary>
	public abstract class ProblemFormBase : System.Windows.Forms.Form { 
		/// <summary>
		/// Shared with every problem window; the constructor takes its mem from it, so it must be
		/// non-null.
		/// </summary>
		private AVCalculator mainForm; // La referencia al formulario central.
		protected MainMenu mainMenu1;
		protected MenuItem menuItem1;		
		protected MenuItem menuItem2;
		protected MenuItem menuItem3;
		protected MenuItem menuItem4;
		protected StandardCalc calculator;
		protected Memory mem;
		public String[] pics;

		private void InitializeComponent() {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ProblemFormBase)); 
			
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.imageList1 = new System.Windows.Forms.ImageList();
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource"))));
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource1"))));
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource2"))));
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource3"))));
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource4"))));
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource5"))));
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource6"))));
			this.imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource7"))));
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			// 
			// ProblemFormBase
			// 
			this.Text = "Avia(E6-B)";
		}

		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ImageList imageList1;


		/// <summary>
		/// Método abstracto que se encarga de inicializar los campos con
		/// la información del problema que se ha pasado como parámetro.
		/// </summary>
		public abstract void SetFields(ProblemDef problemDef);

		////////////////// Código de la ventana /////////////////


		[StructLayout(LayoutKind.Sequential)]
		public class ProcessInfo {
		/// <summary>
		/// The four ints match the order of the Win32 PROCESS_INFORMATION structure that
		/// CreateProcess fills in.
		/// </summary>
		public int Process;
		public int Thread;
		public int ProcessID;
		public int ThreadID;
		}

		[DllImport("coredll.Dll")]
		private static extern int CreateProcess (
			string strImageName,
			string strCmdLine,
			IntPtr pProcessAttributes,
			IntPtr pThreadAttributes,
			int bInheritsHandle,
			int dwCreationFlags,
			IntPtr pEnvironment,
			IntPtr pCurrentDir,
			Byte [] bArray,
			ProcessInfo oProc);

		public int test = 0;
		public ProblemFormBase(AVCalculator mainForm) { 
			this.mainForm = mainForm;
			mem = mainForm.mem;

			this.Closing += new System.ComponentModel.CancelEventHandler(this.ProblemForm_Closing);

			// Menú de opciones de navegación fija.
			mainMenu1 = new System.Windows.Forms.MainMenu(); 
			menuItem1 = new System.Windows.Forms.MenuItem();
			menuItem2 = new System.Windows.Forms.MenuItem();
			menuItem3 = new System.Windows.Forms.MenuItem();
			menuItem4 = new System.Windows.Forms.MenuItem();
			// Q and Img are only attached in dependent mode; otherwise they are built but never
			// shown.
			if(mainForm.dependent){
				mainMenu1.MenuItems.Add(menuItem1);
				mainMenu1.MenuItems.Add(menuItem4);
			}
			mainMenu1.MenuItems.Add(menuItem2);
			mainMenu1.MenuItems.Add(menuItem3);
			//////////
			menuItem1.Text = "Q";
			menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			menuItem4.Text = "Img";
			menuItem2.Text = "Operations";
			menuItem3.Text = "Index";
			menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
			///////////////

			this.MaximizeBox = false;
			this.Menu = mainMenu1;
			this.MinimizeBox = false;
		}




		/// <summary>
		/// Añade un panel u otro control cuyo tamaño se ajusta parcialmente
		/// con el tamaño del formulario general.
		/// <param name="panel">Panel de datos o cualquier Control</param> 
		/// <param name="x">Posición horizontal del control.</param> 
		/// <param name="y">Posición vertical del control.</param> 
		/// <param name="w">Anchura horizontal del control.</param> 
		/// <param name="h">Anchura vertical del control.</param> 
		///</summary>
		protected void AddResizeControl(Control panel, int x, int y, int w, int h){
			// The position and size are applied once; nothing here changes them when the form
			// resizes.
			panel.Location = new Point(x, y); // Posición fija.
			panel.Size = new Size(w, h); // Anchura fija.
			this.Controls.Add(panel);
		}		


		/// <summary>
		/// Método que inicializa el catálogo de operaciones para cada formulario.
		/// </summary>
		public void AddOpMenus(){
			// The menu index equals the array position, which operationItem_Click uses to find the
			// problem.
			for(int i = 0;i < mainForm.problems.Length; ++i){
				MenuItem mi = new IndexedMenuItem(i);
				mi.Text = mainForm.problems[i].Name;
				mi.Click += new System.EventHandler(this.operationItem_Click);
				menuItem2.MenuItems.Add(mi);
			}
		}


		public void AddOpMenusImg(){
			int count = 0;
			// At most three non-empty names fit; a fourth throws IndexOutOfRangeException.
			pics = new String[3];
			char[] delimiters = new char[]{','};
			string[] names = mainForm.picturesstr.Split(delimiters);
			
			foreach(String name in names){
				// Empty entries are skipped, so "a,,b" gives indices 0 and 1, matching pics.
				if(name != ""){
					pics[count] = name;
					MenuItem mi = new IndexedMenuItem(count);
					// Drops the last four characters, e.g. "wind.jpg" becomes "wind"; names under
					// four characters throw.
					mi.Text = name.Substring(0,name.Length - 4);
					mi.Click += new System.EventHandler(this.imageItem_Click);
					menuItem4.MenuItems.Add(mi);
					++count;
				}
			}
		}


		/// <summary>
		/// Método que regresa al menú principal.
		/// </summary>
		private void menuItem3_Click(object sender, System.EventArgs e){
			mainForm.Show();
			this.Hide();
		}

		/// <summary>
		/// Método que imprime la pregunta en la aplicación.
		/// </summary>
		private void menuItem1_Click(object sender, System.EventArgs e){
			MessageBox.Show(mainForm.Question);
		}

		private void operationItem_Click(object sender, System.EventArgs e){
			IndexedMenuItem mi = (IndexedMenuItem)sender;
			// Choosing this form's own entry only reloads its fields.
			if(this != mainForm.problems[mi.Index].Form){
				mainForm.problems[mi.Index].Form.Show();
				this.Hide();
			}
			mainForm.problems[mi.Index].Form.SetFields(mainForm.problems[mi.Index]);
		}





		private void imageItem_Click(object sender, System.EventArgs e){
			IndexedMenuItem mi = (IndexedMenuItem)sender;
			// With no image path set, the click does nothing.
			if(mainForm.AdditionalImagePath != ""){
				ProcessInfo oProcInfo = new ProcessInfo(); // Para controlar la aplicación.
				// The return value and the handles in oProcInfo are not read.
				CreateProcess(@"pimg.exe",mainForm.AdditionalImagePath + @"\" + pics[mi.Index],IntPtr.Zero,IntPtr.Zero,0,0,IntPtr.Zero,IntPtr.Zero,new byte[128],oProcInfo);
			}
		}

		/// <summary>
		/// Al cerrar el formulario se regresa al menú principal sin destruirlo.
		/// </summary>
		private void ProblemForm_Closing(object sender, System.ComponentModel.CancelEventArgs e){
			mainForm.Show();
			this.Hide();
			// Cancelling keeps the form alive so it can be shown again from the index.
			e.Cancel = true;
		}

	} 
} 
