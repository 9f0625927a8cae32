// Stands in for QuaneniaSoftware.Windows.Controls.SyntaxEditor.EditActions.InsertLineBreakAction of QuaneniaSoftware's
// SyntaxEditor: the edit action that replaces the selection with a line break and puts the caret on the new line.
using System;
using System.Windows.Input;

namespace QuaneniaSoftware.Windows.Controls.SyntaxEditor.EditActions
{
    public class InsertLineBreakAction
    {
        /// <summary>A binding that runs the action on the view of the SyntaxEditor whose CommandBindings hold it.</summary>
        public CommandBinding CreateCommandBinding(RoutedCommand command)
        {
            return new CommandBinding(command, (sender, e) =>
            {
                Execute(((SyntaxEditor)sender).ActiveView);
                e.Handled = true;
            });
        }

        public virtual void Execute(IEditorView view)
        {
            SyntaxEditor editor = view.SyntaxEditor;
            int start = editor.SelectionStart;
            editor.SelectedText = Environment.NewLine;
            editor.CaretIndex = start + Environment.NewLine.Length;
        }
    }
}
