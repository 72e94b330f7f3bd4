// Stand-in for devDept Eyeshot (devDept.Eyeshot.Labels): screen labels that the viewport can select.
namespace devDept.Eyeshot.Labels
{
    public abstract class Label
    {
        public bool Selectable { get; set; } = true;

        public bool Selected { get; set; }
    }

    public class LeaderAndText : Label
    {
    }
}
