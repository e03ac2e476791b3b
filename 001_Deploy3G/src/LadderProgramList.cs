/*
 * Lists each ladder program by name in a checked list, and on Export writes the code of each
 * checked program to a file in a folder the user picks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Deploy3G
{
    public partial class LadderProgramList : Form
    {
        List<LadderProgram> activeladderprograms;
        public LadderProgramList(List<LadderProgram> lprogram)
        {
            InitializeComponent();
            
            foreach (LadderProgram prog in lprogram)
            {
                ListLadderPrograms.Items.Add(prog.ProgramName);
                
            }
            // Checked indices are looked up in this list by position, so its order must match the
            // list box items.
            this.activeladderprograms = lprogram;
        }

        private void Export_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog directory = new FolderBrowserDialog();
            DialogResult result = directory.ShowDialog();
            if (result == DialogResult.OK)
            {
                foreach (int indexChecked in ListLadderPrograms.CheckedIndices)
                {
                    // The file name is the bare program name, and an existing file with that name
                    // is overwritten.
                    string fileName = directory.SelectedPath + "\\" + activeladderprograms.ElementAt(indexChecked).ProgramName;
                    using System.IO.TextWriter file = new System.IO.StreamWriter(fileName);
                    file.Write(activeladderprograms.ElementAt(indexChecked).Code);
                    file.Close(); 
                }
            }
            // The form closes even when the folder dialog is cancelled.
            this.Close();
        }

        private void ListLadderPrograms_SelectedIndexChanged(object sender, EventArgs e)
        {

        }
    }
}
