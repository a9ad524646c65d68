/*
 * Actuator with a list of integer preset positions: add presets, set or get a position, move to it
 * or home, initialize, and expose its IO points.
 */
using System.Collections.Generic;

namespace ZalraRex
{
    public interface IPreprogrammedActuator
    {
        List<int> PreProgrammedPositions { get; }

        void AddPreProgrammedPositions(int Position);

        void SetPosition(int Position);

        int GetPosition();

        void MoveToPosition();

        void MoveHome();

        void Init();

        IOPoints IO { get; }
    }
}
