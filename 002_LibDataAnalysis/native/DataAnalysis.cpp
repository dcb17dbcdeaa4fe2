// Native part of LibDataAnalysis, called through DataAnalysisCpp.cs
// ("transform body_mass_processing", Interpret_bodyMass3 in Module1.52.vb).
//
// AnalyzeBodyMass turns the raw habitat scale channel (habitat + animal when it is inside)
// into a body mass track, one value per sample:
//  1. A sample is stable when the smaller SD of the two sdSlide windows ending and starting
//     at it lies in [minSD, maxSD], and its reading is in [minHabitatMass, maxHabitatMass].
//  2. Runs of stable samples form level sections; a jump of minMassAllowed / 2 or more
//     between neighbours starts a new section.
//  3. The habitat (tare) starts as the lowest section. A section less than minMassAllowed
//     above the tare is the empty habitat and becomes the new tare; one heavier by
//     minMassAllowed..maxMassAllowed is a weighing of that mass.
//  4. Weighings further than z * median from the median weighing are outliers.
//  5. The track is 0 where there is no weighing. Gaps between weighings are filled
//     linearly; before the first and after the last the end value is held only when
//     extrapolate is set (as StitchChannel does in the VB program).
// The result is malloc'd; the caller hands it back to Collect.

#include <algorithm>
#include <cmath>
#include <cstdlib>
#include <vector>

namespace {

struct Section {
    int from, to;
    double value;
};

double WindowSD(const float* data, int from, int n)
{
    double mean = 0, sum2 = 0;
    for (int i = from; i < from + n; i++) mean += data[i];
    mean /= n;
    for (int i = from; i < from + n; i++) sum2 += (data[i] - mean) * (data[i] - mean);
    return std::sqrt(sum2 / (n - 1));
}

}

extern "C" float* AnalyzeBodyMass(float* data, int count, float z, int sdSlide, float minSD, float maxSD,
    float minHabitatMass, float maxHabitatMass, float minMassAllowed, float maxMassAllowed, bool extrapolate)
{
    float* result = static_cast<float*>(calloc(count, sizeof(float)));

    // 1 + 2: level sections of stable samples
    std::vector<Section> sections;
    for (int i = 0; i < count; i++) {
        double sd = INFINITY;
        if (i + 1 >= sdSlide) sd = WindowSD(data, i - sdSlide + 1, sdSlide);
        if (i + sdSlide <= count) sd = std::min(sd, WindowSD(data, i, sdSlide));
        if (sd < minSD || sd > maxSD || data[i] < minHabitatMass || data[i] > maxHabitatMass) continue;
        if (sections.empty() || sections.back().to != i - 1 || std::fabs(data[i] - data[i - 1]) >= minMassAllowed / 2)
            sections.push_back({ i, i, 0 });
        sections.back().to = i;
        sections.back().value += data[i];
    }
    if (sections.empty()) return result;

    // 3: tare and weighings
    double tare = INFINITY;
    for (auto& s : sections) {
        s.value /= s.to - s.from + 1;
        tare = std::min(tare, s.value);
    }
    std::vector<Section> weighings;
    for (const auto& s : sections) {
        double mass = s.value - tare;
        if (mass < minMassAllowed) tare = s.value;
        else if (mass <= maxMassAllowed) weighings.push_back({ s.from, s.to, mass });
    }
    if (weighings.empty()) return result;

    // 4: outliers
    std::vector<double> masses;
    for (const auto& w : weighings) masses.push_back(w.value);
    std::nth_element(masses.begin(), masses.begin() + masses.size() / 2, masses.end());
    double median = masses[masses.size() / 2];
    for (const auto& w : weighings)
        if (std::fabs(w.value - median) <= z * median)
            for (int i = w.from; i <= w.to; i++) result[i] = static_cast<float>(w.value);

    // 5: gaps
    int last = -1;
    for (int i = 0; i < count; i++) {
        if (result[i] == 0) continue;
        if (last < 0) {
            if (extrapolate) std::fill(result, result + i, result[i]);
        } else {
            for (int j = last + 1; j < i; j++)
                result[j] = result[last] + (result[i] - result[last]) * (j - last) / (i - last);
        }
        last = i;
    }
    if (extrapolate && last >= 0) std::fill(result + last + 1, result + count, result[last]);
    return result;
}

extern "C" void Collect(void* ptr)
{
    free(ptr);
}
