/*
 * Shows a modal MyInputBox2 dialog set up with the given type, prompt, caption and default text,
 * and returns its DialogResult; newValue is only overwritten when that result is OK, so Cancel
 * leaves the caller's value as it was.
 */
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace ZentaRa
{
    public class MyInputBox
    {
        public static DialogResult Show(enumInputBoxType inputBoxType, string prompt, string title, string defaultValue, ref object newValue)
        {
            MyInputBox2 inputBox = new MyInputBox2();
            inputBox.InputBoxType = inputBoxType;
            inputBox.FormPrompt = prompt;
            inputBox.FormCaption = title;
            inputBox.DefaultValue = defaultValue;
            DialogResult result = inputBox.ShowDialog();
            if (result == DialogResult.OK)
            {
                // GetObjectValue hands back a boxed copy when the response is a value type.
                newValue = RuntimeHelpers.GetObjectValue(inputBox.InputResponse);
            }
            inputBox.Close();
            return result;
        }
    }
}
